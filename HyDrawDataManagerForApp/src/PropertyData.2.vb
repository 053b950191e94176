Imports HyDrawSystem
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
            oSpec.Datatype = CInt(oRow("PropertyDataType"))
            oSpec.UnitCategory = CInt(oRow("UnitCategory"))
            oSpec.SortKey = CInt(oRow("SortKey"))
            oSpec.DesignProperty = Design OrElse (oRows.Columns.Contains("IsDesign") AndAlso CInt(oRow("IsDesign")) = 1)
            If Values IsNot Nothing AndAlso Values.Table.Columns.Contains(oSpec.InternalName) Then oSpec.Value = If(Values(oSpec.InternalName) Is DBNull.Value, String.Empty, Values(oSpec.InternalName))
            oSpec.InitalValue = oSpec.Value
            oProperties.AddProperty(oSpec)
        Next
        Return oProperties
    End Function

    Protected Function ScopeProperties(ByVal Design As Boolean) As Properties
        Return ToProperties(oConn.Table("SELECT " & PropertyColumns & " FROM Properties WHERE Scope=@p0 AND IsDesign=@p1 ORDER BY SortKey", Scope, If(Design, 1, 0)), Nothing, Design)
    End Function
End Class
