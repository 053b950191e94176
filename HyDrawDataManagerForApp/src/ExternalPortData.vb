Imports HyDrawCAD2024_Utility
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

    Public Function GetPortSizeForPortType(ByVal PortType As String, ByVal UnitType As Integer) As DataTable
        Return oConn.Table(SizeColumns & "WHERE PortType=@p0 ORDER BY PressureLineMaxFlow", PortType)
    End Function

    Public Function GetPortSizeData(ByVal PortType As String, ByVal PortSize As String) As DataTable
        Return oConn.Table(SizeColumns & "WHERE PortType=@p0 AND PortSize=@p1", PortType, PortSize)
    End Function

    ''' <summary>The port sizes of the type rated for the pressure that carry the flow on a pressure or a return line (blank = any), smallest flow first.</summary>
    Public Function GetPortSizeData(ByVal PressureLine As Boolean, ByVal PortType As String, ByVal MaxPressure As String, ByVal MaxFlow As String, ByVal UnitType As Integer) As DataTable
        Return oConn.Table(SizeColumns & "WHERE PortType=@p0 AND RatedPressure>=@p2 AND (CASE WHEN @p1=1 THEN PressureLineMaxFlow ELSE ReturnLineMaxFlow END)>=@p3 ORDER BY PressureLineMaxFlow, RatedPressure", PortType, If(PressureLine, 1, 0), Val(MaxPressure), Val(MaxFlow))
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
