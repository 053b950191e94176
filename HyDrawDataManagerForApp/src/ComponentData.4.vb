Imports HyDrawSystem
Partial Public Class ComponentData
#Region "Properties of a component type or model, and saving models"
    Private Function ApplicationIDOf(ByVal Application As Object) As Integer
        If IsNumeric(Application) Then Return CInt(Application)
        Return Number("SELECT ApplicationID FROM Applications WHERE ApplicationName=@p0 OR InternalName=@p0", Application)
    End Function

    Private Function TypeIDOf(ByVal ComponentType As String, ByVal Application As Object) As Integer
        Return GetCompTypeIDFromCompType(ComponentType, ApplicationIDOf(Application))
    End Function

    ''' <summary>The model properties of the component type, with the values of the model (by model code or part number) when one is named.</summary>
    Private Function TypeProperties(ByVal ComponentTypeID As Integer, ByVal ModelCode As String, Optional ByVal PartNumber As String = "") As Properties
        Dim oModel As DataTable = ModelTable("m.ComponentTypeID=@p0 AND ((@p1<>'' AND m.ModelCode=@p1) OR (@p2<>'' AND m.PartNumber=@p2))", ComponentTypeID, If(ModelCode, ""), If(PartNumber, ""))
        Dim oProperties As Properties = ToProperties(GetCompCustProperty(ComponentTypeID.ToString), If(oModel.Rows.Count > 0, oModel.Rows(0), Nothing))
        ' The model's own columns, which the callers read as properties (ModelCode); empty when no model is named.
        For Each sName As String In New String() {"ModelCode", "Manufacturer", "BaseModel", "PartNumber"}
            Dim sValue As String = If(oModel.Rows.Count > 0, oModel.Rows(0)(sName).ToString, String.Empty)
            oProperties.AddProperty(New PropertySpec(sName, sName) With {.Value = sValue, .InitalValue = sValue})
        Next
        Return oProperties
    End Function

    Private Function TypeDesignProperties(ByVal ComponentTypeID As Integer) As Properties
        Return ToProperties(oConn.Table(TypeProperty & "WHERE t.ComponentTypeID=@p0 AND p.IsDesign=1 ORDER BY p.SortKey", ComponentTypeID), Nothing, True)
    End Function

    Public Function GetPropertiesInsertSymbolByID(ByVal ComponentTypeID As Integer, ByVal ApplicationID As Integer, ByVal UnitType As Integer, Optional ByVal ModelCode As String = "") As Properties
        Return TypeProperties(ComponentTypeID, ModelCode)
    End Function

    Public Function GetPropertiesInsertSymbol(ByVal ComponentType As String, ByVal Application As Object, ByVal UnitType As Integer, Optional ByVal ModelCode As String = "") As Properties
        Return TypeProperties(TypeIDOf(ComponentType, Application), ModelCode)
    End Function

    Public Function GetPropertiesInsertSymbolByPartNumber(ByVal ComponentType As String, ByVal Application As Object, ByVal UnitType As Integer, ByVal PartNumber As String) As Properties
        Return TypeProperties(TypeIDOf(ComponentType, Application), "", PartNumber)
    End Function

    Public Function GetComponentDesignPropertiesInsertSymbolByID(ByVal ComponentTypeID As Integer, ByVal ApplicationID As Integer, ByVal UnitType As Integer) As Properties
        Return TypeDesignProperties(ComponentTypeID)
    End Function

    Public Function GetComponentDesignProperties(ByVal ComponentType As String, ByVal Application As Object, ByVal UnitType As Integer) As Properties
        Return TypeDesignProperties(TypeIDOf(ComponentType, Application))
    End Function

    Public Function GetComponentDesignPropertiesInsertSymbol(ByVal ComponentType As String, ByVal Application As Object, ByVal UnitType As Integer) As Properties
        Return TypeDesignProperties(TypeIDOf(ComponentType, Application))
    End Function

    Public Function GetModelPropertiesForApplicationNew(ByVal ModelCode As String, ByVal UnitType As Integer) As Properties
        Return TypeProperties(Number("SELECT ComponentTypeID FROM ModelCode WHERE ModelCode=@p0", ModelCode), ModelCode)
    End Function

    ''' <summary>Writes the values of the model properties; ModelCode, Manufacturer, BaseModel and PartNumber go to the model's own columns.</summary>
    Private Sub WriteModel(ByVal oCompData As Properties, ByVal ModelCodeID As Integer)
        For Each oSpec As PropertySpec In oCompData
            Dim sValue As String = If(oSpec.Value, String.Empty).ToString
            Select Case oSpec.InternalName.ToUpperInvariant
                Case "MODELCODE", "MANUFACTURER", "BASEMODEL", "PARTNUMBER"
                    oConn.Exec("UPDATE ModelCode SET " & oSpec.InternalName & "=@p1 WHERE ModelCodeID=@p0", ModelCodeID, sValue)
                Case Else
                    Dim PropertyID As Integer = Number("SELECT PropertyID FROM Properties WHERE Scope='Component' AND IsDesign=0 AND InternalName=@p0", oSpec.InternalName)
                    If PropertyID = 0 Then Continue For
                    oConn.Exec("DELETE FROM ModelPropertyValue WHERE ModelCodeID=@p0 AND PropertyID=@p1", ModelCodeID, PropertyID)
                    If sValue <> String.Empty Then oConn.Exec("INSERT INTO ModelPropertyValue(ModelCodeID, PropertyID, Value) VALUES(@p0,@p1,@p2)", ModelCodeID, PropertyID, sValue)
            End Select
        Next
    End Sub

    Public Function UpdateComponentData(ByVal oCompData As Properties, ByVal ModelCodeID As Integer, ByRef Message As String, ByVal UnitType As Integer, ByVal Overwrite As Boolean) As Boolean
        If Number("SELECT COUNT(*) FROM ModelCode WHERE ModelCodeID=@p0", ModelCodeID) = 0 Then
            Message = "Model " & ModelCodeID & " not found"
            Return False
        End If
        WriteModel(oCompData, ModelCodeID)
        Return True
    End Function

    ''' <summary>Adds a model of the component type; its ModelCode property must be set and new to the library.</summary>
    Public Function InsertCompData(ByVal oCompData As Properties, ByVal ComponentTypeID As Integer, ByVal ApplicationID As Integer, ByVal UnitType As Integer, ByVal Overwrite As Boolean) As Boolean
        Dim oCode As PropertySpec = oCompData("ModelCode")
        If oCode Is Nothing OrElse If(oCode.Value, "").ToString.Trim = String.Empty Then Return False
        Dim ModelCodeID As Integer = getModelCodeIDbyModelCode(oCode.Value.ToString)
        If ModelCodeID > 0 And Not Overwrite Then Return False
        If ModelCodeID = 0 Then
            ModelCodeID = oConn.NewID("ModelCode", "ModelCodeID")
            oConn.Exec("INSERT INTO ModelCode(ModelCodeID, ModelCode, ComponentTypeID, Manufacturer, BaseModel, PartNumber, ApplicationID) VALUES(@p0,@p1,@p2,'','','',@p3)", ModelCodeID, oCode.Value.ToString, ComponentTypeID, ApplicationID)
        End If
        WriteModel(oCompData, ModelCodeID)
        Return True
    End Function

    ''' <summary>Saves the accessory as a model of its component type (added, or updated when its model code is known).</summary>
    Public Function SaveAccessory(ByVal oAccessory As Accessory, ByVal Application As String, ByVal UnitType As Integer) As Boolean
        Dim ApplicationID As Integer = ApplicationIDOf(Application)
        Return InsertCompData(oAccessory.ModelData, GetCompTypeIDFromCompType(oAccessory.ComponentType, ApplicationID), ApplicationID, UnitType, True)
    End Function

    Public Function SaveAccessories(ByVal oAccessories As Accessories, ByVal Application As String, ByVal UnitType As Integer) As Boolean
        Dim bSaved As Boolean = True
        For Each oAccessory As Accessory In oAccessories
            bSaved = SaveAccessory(oAccessory, Application, UnitType) And bSaved
        Next
        Return bSaved
    End Function
#End Region
End Class
