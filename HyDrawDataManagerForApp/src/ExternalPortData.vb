Imports HyDrawCAD2024_Utility
Imports HyDrawSystem

''' <summary>The external ports of a system: port types, port sizes with their limits, and the port properties.</summary>
Partial Public Class ExternalPortData
    Inherits PropertyData
    Private Const SizeColumns As String = "SELECT PortSizeID, PortType, PortSize, Description, RatedPressure, PressureLineMaxFlow, ReturnLineMaxFlow, CavityName, Mounting, NominalID, WithOring, WithThroughBoltHoles FROM PortSize "

    Public Sub New(ByVal DataPath As String, ByVal oUtility As CUtility)
        MyBase.New(DataPath & "\" & oUtility.LibraryName, "Port")
    End Sub

    ''' <summary>The port types, the name first (callers list column 0).</summary>
    Public Function GetPortType() As DataTable
        Return oConn.Table("SELECT PortType, PortTypeID FROM PortType ORDER BY PortType")
    End Function

    ''' <summary>The port sizes of the type, their pressure and flows in the default units of the unit system (UnitType, 1 imperial; any other: the library's).</summary>
    Public Function GetPortSizeForPortType(ByVal PortType As String, ByVal UnitType As Integer) As DataTable
        Dim oTable As DataTable = oConn.Table(SizeColumns & "WHERE PortType=@p0 ORDER BY PressureLineMaxFlow", PortType)
        For Each oLimit In {("RatedPressure", 1), ("PressureLineMaxFlow", 2), ("ReturnLineMaxFlow", 2)}
            Dim oUnit As DataTable = oConn.Table("SELECT k.MultiplicationFactor, t.UnitPrecision FROM UnitCategory c JOIN Units t ON t.UnitCategoryID=c.UnitCategoryID AND t.UnitType=@p1 AND t.IsDefault=1 " &
                "JOIN UnitConversion k ON k.ToUnitID=t.UnitID AND k.FromUnitID=CASE (SELECT Value FROM Settings WHERE Name='CurrentUnitType') WHEN '1' THEN c.UnitIDImperial ELSE c.UnitIDMetric END WHERE c.UnitCategoryID=@p0", oLimit.Item2, UnitType)
            For Each oRow As DataRow In If(oUnit.Rows.Count = 0, New DataRow() {}, oTable.Select())
                oRow(oLimit.Item1) = Math.Round(CDbl(oRow(oLimit.Item1)) * CDbl(oUnit.Rows(0)(0)), CInt(oUnit.Rows(0)(1)))
            Next
        Next
        Return oTable
    End Function

    Public Function GetPortSizeData(ByVal PortType As String, ByVal PortSize As String) As DataTable
        Return oConn.Table(SizeColumns & "WHERE PortType=@p0 AND PortSize=@p1", PortType, PortSize)
    End Function

    ''' <summary>The port sizes of the type rated for the pressure that carry the flow on a pressure or a return line (blank = any), smallest flow first;
    ''' the pressure and flow given and answered in the units of the unit system.</summary>
    Public Function GetPortSizeData(ByVal PressureLine As Boolean, ByVal PortType As String, ByVal MaxPressure As String, ByVal MaxFlow As String, ByVal UnitType As Integer) As DataTable
        Dim oTable As DataTable = GetPortSizeForPortType(PortType, UnitType)
        For Each oRow As DataRow In oTable.Select().Where(Function(r) CDbl(r("RatedPressure")) < Val(MaxPressure) OrElse CDbl(r(If(PressureLine, "PressureLineMaxFlow", "ReturnLineMaxFlow"))) < Val(MaxFlow))
            oTable.Rows.Remove(oRow)
        Next
        Return oTable
    End Function

    Public Function isPortExists(ByVal PortSize As String) As Boolean
        Return Exists("SELECT 1 FROM PortSize WHERE PortSize=@p0", PortSize)
    End Function

    Public Function GetPortDesignProperties() As DataTable
        Return GetDisplayableDesignProperties()
    End Function

    Public Function GetPortDisplayPropertyWithUnitCategory() As DataTable
        Return GetDisplayPropertyWithUnitCategory()
    End Function
End Class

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
