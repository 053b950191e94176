Imports HyDrawSystem
Partial Public Class SubSystemsData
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
        Dim oTable As DataTable = oConn.Table(SubSystemColumns & "WHERE s.ModelCode=@p0", ModelCode)
        PopulateOptionalProperties(oTable)
        Dim oRow As DataRow = If(oTable.Rows.Count > 0, oTable.Rows(0), Nothing)
        SubsystemTypeProp = New Properties
        For Each sName As String In New String() {"ModelCode", "Manufacturer", "Description", "CategoryName", "DrawingName"}
            SubsystemTypeProp.AddProperty(New PropertySpec(sName, sName) With {.Value = If(oRow Is Nothing, "", oRow(sName).ToString)})
        Next
        Return PropertiesOf(GetProperties(GetApplicationName(CInt(If(oRow Is Nothing, 1, oRow("ApplicationID"))))), oRow)
    End Function

    Public Function GetHyDrawSubSystemProperties(ByVal Application As String, ByRef SubsystemTypeProp As Properties, ByVal UnitType As Integer) As Properties
        SubsystemTypeProp = New Properties
        For Each sName As String In New String() {"ModelCode", "Manufacturer", "Description", "CategoryName", "DrawingName"}
            SubsystemTypeProp.AddProperty(New PropertySpec(sName, sName))
        Next
        Return PropertiesOf(GetProperties(Application), Nothing)
    End Function

    Private Sub WriteValues(ByVal SubSystemData As Properties, ByVal SubSystemID As Integer)
        For Each oSpec As PropertySpec In SubSystemData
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
        If oConn.Exec("UPDATE SubSystem SET CategoryID=@p1 WHERE SubSystemID=@p0", SubSystemID, GetCategoryID(Category)) = 0 Then Return False
        WriteValues(SubSystemData, SubSystemID)
        Return True
    End Function

    Public Function AddSubSystem(ByVal SubSystemData As Properties, ByVal DrawingName As String, ByVal Application As String, ByVal Category As String, ByVal UnitType As Integer) As Boolean
        Dim oCode As PropertySpec = SubSystemData("ModelCode")
        Dim sCode As String = If(oCode Is Nothing, DrawingName, If(oCode.Value, "").ToString)
        If IsModelCodeExist(sCode) OrElse Not AddSubSystem(DrawingName, Category, sCode, "", "", Application) Then Return False
        WriteValues(SubSystemData, GetSubsystemID(sCode))
        Return True
    End Function
End Class
