Imports HyDrawDataManagerForApp

Partial Public Class ComponentData
    Implements IDisposable

    ''' <summary>
    ''' Gets model data linked to symbol
    ''' </summary>
    ''' <param name="symbolName">Symbol name</param>
    ''' <param name="LibraryID">library id</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetModelDataLinkedToSymbol(ByVal symbolName As String, ByVal LibraryID As Integer) As DataTable
        ' Pass-through call: result rows, or an empty table, come back unchanged from the data
        ' manager.
        Return oDataComponent.GetModelDataLinkedToSymbol(symbolName, LibraryID)
    End Function
    ''' <summary>
    ''' Gets model data linked to symbol when multiple model families are assigned to single symbol
    ''' </summary>
    ''' <param name="symbolName"></param>
    ''' <param name="LibraryID"></param>
    ''' <param name="IsmultFamily"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetModelDataLinkedToSymbolMultModelFamily(ByVal symbolName As String, ByVal LibraryID As Integer, ByRef IsmultFamily As Boolean) As DataTable
        ' IsmultFamily is ByRef and is handed straight through, so the caller's variable ends up
        ' holding whatever flag the data manager sets, marking a symbol that maps to more than one
        ' model family.
        Return oDataComponent.GetModelDataLinkedToSymbolMultModelFamily(symbolName, LibraryID, IsmultFamily)
    End Function

    Public Function UpdatetoCAD2018(Optional ByVal oPath As String = "") As Boolean
        ' Returns the data manager's success flag for the given path; an empty path is forwarded
        ' as it is.
        UpdatetoCAD2018 = oDataComponent.UpdatetoCAD2018(oPath)
    End Function

    Public Function UpdatetoCAD2020(Optional ByVal oPath As String = "") As Boolean
        ' The result is whatever the data manager's UpdatetoCAD2019 routine reports for the same
        ' path.
        UpdatetoCAD2020 = oDataComponent.UpdatetoCAD2019(oPath)
    End Function


    ''' <summary>
    ''' gets Medium code based on component group
    ''' </summary>
    ''' <param name="componentGroup"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMediumCode(ByVal componentGroup As String)
        ' With no As clause the function returns Object, so callers receive the data manager's
        ' value late-bound.
        Return oDataComponent.GetMediumCode(componentGroup)
    End Function
    Public Function GetComponentCodeFromComponentType(ByVal componentType As String)
        Return oDataComponent.GetComponentCodeFromComponentType(componentType)
    End Function

    ''' <summary>
    ''' The array of internal names is forwarded as one query; GetUnitNCategoryDetails builds this
    ''' array from a table's column names.
    ''' </summary>
    Public Function GetPropertyUnitCategoryIDFromInternalName(ByVal InternalName() As String) As DataTable
        GetPropertyUnitCategoryIDFromInternalName = oDataComponent.GetPropertyUnitCategoryIDFromInternalName(InternalName)
    End Function

    Public Function GetPropertiesInsertSymbolByID(ByVal ComonentID As Integer, ByVal ApplicationID As Integer, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, Optional ByVal modelcode As String = "") As HyDrawSystem.Properties
        ' Two steps: the data manager fetches the properties for the component ID and model code,
        ' and then the result is converted with the shared unit settings before it is returned.
        GetPropertiesInsertSymbolByID = oDataComponent.GetPropertiesInsertSymbolByID(ComonentID, ApplicationID, UnitType, modelcode)

        'Changing back to the format saved in database
        GetPropertiesInsertSymbolByID = MDataInterface.ChangePropValueToCurrentUnit(GetPropertiesInsertSymbolByID, UnitType, objhydarwunits)
    End Function

    Public Function GetComponentDesignPropertiesInsertSymbolByID(ByVal componentTypeID As Integer, ByVal applicationTypeID As Integer, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Properties
        Dim objProperties As New HyDrawSystem.Properties
        objProperties = oDataComponent.GetComponentDesignPropertiesInsertSymbolByID(componentTypeID, applicationTypeID, UnitType)

        'Changing back to the format saved in database
        GetComponentDesignPropertiesInsertSymbolByID = MDataInterface.ChangePropValueToCurrentUnit(objProperties, UnitType, objhydarwunits)
    End Function

    ''' <summary>
    ''' Treats the column names of oTempTable as property internal names and looks up the unit
    ''' category of each. It then looks up the unit details for those categories and returns both
    ''' tables through the ByRef arguments.
    ''' </summary>
    Public Sub GetUnitNCategoryDetails(ByVal oTempTable As DataTable, ByRef oUnitCategory As DataTable, ByRef oUnitsDetails As DataTable)
        ' A table with no rows leaves both ByRef tables exactly as the caller passed them, even if
        ' the table has columns.
        If oTempTable.Rows.Count = 0 Then Exit Sub
        ' The array is sized to the column count; for columns "Flow" and "Head" it becomes
        ' {"Flow", "Head"}, in column order.
        Dim InternalName() As String = New String(oTempTable.Columns.Count - 1) {}
        For j = 0 To oTempTable.Columns.Count - 1
            Dim propInternalName As String = oTempTable.Columns(j).ColumnName
            InternalName(j) = propInternalName
        Next
        ' Guards a table that has rows but zero columns, whose array has length zero; the ByRef
        ' tables are again left unchanged.
        If InternalName.Length = 0 Then Exit Sub
        oUnitCategory = GetPropertyUnitCategoryIDFromInternalName(InternalName)
        If oHyDrawData Is Nothing Then oHyDrawData = MDataInterface.GetHyDrawGentData()
        ' The unit details are looked up from the category table fetched just above, so this step
        ' must come after the category lookup.
        oUnitsDetails = oHyDrawData.GetUnitDetailsForProperties(oUnitCategory)
    End Sub
    ''' <summary>
    ''' Same data-manager call and conversion as GetComponentDesignPropertiesInsertSymbolByID, so
    ''' both return the same result for the same arguments.
    ''' </summary>
    Public Function GetComponentDesignPropertiesInsertSymbol(ByVal componentTypeID As Integer, ByVal applicationTypeID As Integer, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Properties
        Dim objProperties As New HyDrawSystem.Properties
        objProperties = oDataComponent.GetComponentDesignPropertiesInsertSymbolByID(componentTypeID, applicationTypeID, UnitType)

        'Changing back to the format saved in database
        GetComponentDesignPropertiesInsertSymbol = MDataInterface.ChangePropValueToCurrentUnit(objProperties, UnitType, objhydarwunits)
    End Function

    ''' <summary>
    ''' Takes the component type as a name rather than an ID; the fetched design properties get the
    ''' same unit conversion as the other Properties methods.
    ''' </summary>
    Public Function GetComponentDesignPropertiesByID(ByVal ComponentType As String, ByVal applicationTypeID As Integer, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Properties
        Dim objProperties As New HyDrawSystem.Properties
        objProperties = oDataComponent.GetComponentDesignProperties(ComponentType, applicationTypeID, UnitType)
        'Changing back to the format saved in database
        GetComponentDesignPropertiesByID = MDataInterface.ChangePropValueToCurrentUnit(objProperties, UnitType, objhydarwunits)
    End Function

    Public Function GetPropertyUnitCategoryID(ByVal PropertyID As Integer) As Integer
        GetPropertyUnitCategoryID = oDataComponent.GetPropertyUnitCategoryID(PropertyID)
    End Function

    ''' <summary>
    ''' The whole array of type names goes to the data manager in one call, which returns a single
    ''' integer ID.
    ''' </summary>
    Public Function GetCompTypeIDFromCompType(ByVal CompType() As String, ByVal ApplicationID As Integer) As Integer
        GetCompTypeIDFromCompType = oDataComponent.GetCompTypeIDFromCompType(CompType, ApplicationID)
    End Function

    Public Function GetDisplayPropertyInfoWithPropDetails(ByVal displayPropID As DataTable) As DataTable
        Return oDataComponent.GetDisplayPropertyInfoWithPropDetails(displayPropID)
    End Function

    Public Function GetDisplayPropertyIDByInternalName(ByVal InternalName As String) As Integer
        Return oDataComponent.GetDisplayPropertyIDByInternalName(InternalName)
    End Function
    Public Function GetComponentDisplayProperties(ByVal ComponentType As String, ByVal ApplicationId As Integer) As DataTable
        Return oDataComponent.GetComponentDisplayProperties(ComponentType, ApplicationId)
    End Function

    ''' <summary>
    ''' Same fetch-then-convert order as the ID-based method; the conversion must follow the fetch,
    ''' since it works on the values the fetch returns.
    ''' </summary>
    Public Function GetPropertiesInsertSymbol(ByVal componentType As String, ByVal ApplicationId As Integer, ByVal unitType As HyDrawSystem.Utilities.EnumUnitType, Optional ByVal modelcode As String = "") As HyDrawSystem.Properties
        GetPropertiesInsertSymbol = oDataComponent.GetPropertiesInsertSymbol(componentType, ApplicationId, unitType, modelcode)

        'Note: GetPropertiesInsertSymbol function removes the decimal from the units which are changed compared to original and returns the value converted to MKS. Hence it is changed back to the format as saved in database using ChangePropValueToCurrentUnit function
        GetPropertiesInsertSymbol = MDataInterface.ChangePropValueToCurrentUnit(GetPropertiesInsertSymbol, unitType, objhydarwunits)
    End Function

    Public Function GetComponentDesignPropertiesInsertSymbol(ByVal componentType As String, ByVal ApplicationID As Integer, ByVal unitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Properties
        GetComponentDesignPropertiesInsertSymbol = oDataComponent.GetComponentDesignPropertiesInsertSymbol(componentType, ApplicationID, unitType)

        'Changing back to the format saved in database
        GetComponentDesignPropertiesInsertSymbol = MDataInterface.ChangePropValueToCurrentUnit(GetComponentDesignPropertiesInsertSymbol, unitType, objhydarwunits)
    End Function

    Public Function GetPropertyDetailsByID(ByVal PropertyID As Integer) As DataTable
        Return oDataComponent.GetPropertyDetailsByID(PropertyID)
    End Function

    ''' <summary>
    ''' Gets property display name
    ''' </summary>
    ''' <param name="DisplayName"></param>
    ''' <param name="UnitCatID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPropertyDisplayname(ByVal DisplayName As String, ByVal UnitCatID As Integer, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As String
        ' A category ID of zero means no unit suffix, so the display name comes back unchanged.
        If UnitCatID = 0 Then
            Return DisplayName
        Else
            ' Builds the suffix from the unit text for this category and unit type; if that text
            ' is "m", "Length" becomes "Length {m}".
            Dim outputstr As String = GetPropertyUnitsByCategoryID(UnitCatID, UnitType)
            Return DisplayName & " {" & outputstr & "}"
        End If
    End Function

    Public Function GetDesignProperties(ByVal InternalName As String) As DataTable
        Return oDataComponent.GetDesignProperties(InternalName)
    End Function

    ''' <summary>
    ''' The table name is forwarded as given; which tables can be read is decided by the data
    ''' manager.
    ''' </summary>
    Public Function GetTableData(ByVal TableName As String) As DataTable
        Return oDataComponent.GetTableData(TableName)
    End Function

    Public Function GetMasterTableByModelFamily(ByVal ModelFamily As String, ByVal TableName As String) As DataTable
        Return oDataComponent.GetMasterTableByModelFamily(ModelFamily, TableName)
    End Function

    Public Function GetMasterTableByComponentType(ByVal CompType As String, ByVal TableName As String) As DataTable
        Return oDataComponent.GetMasterTableByComponentType(CompType, TableName)
    End Function
    Public Function GetComponentTypeNames(ByVal ComponentTypeID As DataTable) As DataTable
        Return oDataComponent.GetComponentTypeNames(ComponentTypeID)
    End Function


    ''' <summary>
    ''' ComponentTypeID is a String here, unlike the integer IDs used elsewhere, and is passed
    ''' through unconverted.
    ''' </summary>
    Public Function GetSymbolsLinkedToModelCodeAndCompType(ByVal ModelCode As String, ByVal ComponentTypeID As String, ByVal LibraryID As Integer) As DataTable
        GetSymbolsLinkedToModelCodeAndCompType = oDataComponent.GetSymbolsLinkedToModelCodeAndCompType(ModelCode, ComponentTypeID, LibraryID)
    End Function

    Public Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(ByVal Manfacturer As String, ByVal CompTypeID() As Integer, ByVal baseModel As String) As DataTable
        GetSymbolsLinkedToBaseModelManufacturerNCompTypeID = oDataComponent.GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(Manfacturer, CompTypeID, baseModel)
    End Function

    ''' <summary>
    ''' Chooses its data source with UseWCFService: either the client returned by
    ''' returnClientHyDraw32BitDataService or the local data manager.
    ''' </summary>
    Public Function GetComponentData(ByVal ApplicationID As Integer, ByVal compTypeId As String, ByVal manufacturer As String, ByVal modelCode As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal ModelFamily As String, ByVal PartNumber As String) As DataTable

        If UseWCFService() = True Then
            Try
                ' The remote call receives only the application, component type, manufacturer,
                ' model code and unit type; ModelFamily and PartNumber reach only the local call.
                GetComponentData = returnClientHyDraw32BitDataService.GetComponentData(ApplicationID, compTypeId, manufacturer, modelCode, UnitType)

            Catch ex As Exception

                ' Any exception from the remote call is shown in a message box with the localized
                ' prefix and turns into a Nothing result, so callers must check for Nothing.
                MsgBox(oResManager.GetString("Error") & ex.Message)
                GetComponentData = Nothing

            End Try

        Else
            ' compTypeId is converted with CInt here, outside any Try, so a non-numeric string
            ' raises an exception to the caller. The True argument is fixed on every local call.
            GetComponentData = oDataComponent.GetComponentData(ApplicationID, CInt(compTypeId), manufacturer, modelCode, ModelFamily, UnitType, True, PartNumber)

        End If

    End Function


    ''' <summary>
    ''' Get Properties Insert Symbol
    ''' </summary>
    ''' <param name="componentType"></param>
    ''' <param name="applicationType"></param>
    ''' <param name="UnitType"></param>
    ''' <param name="PartNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPropertiesInsertSymbolByPartNumber(ByVal componentType As String, ByVal applicationType As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal PartNumber As String) As HyDrawSystem.Properties
        ' applicationType is a String here and goes through unconverted; the result then gets the
        ' same unit conversion as the other Properties methods.
        GetPropertiesInsertSymbolByPartNumber = oDataComponent.GetPropertiesInsertSymbolByPartNumber(componentType, applicationType, UnitType, PartNumber)

        'Changing back to the format saved in database
        GetPropertiesInsertSymbolByPartNumber = MDataInterface.ChangePropValueToCurrentUnit(GetPropertiesInsertSymbolByPartNumber, UnitType, objhydarwunits)
    End Function
    ''' <summary>
    ''' Parameterless lookups; each one returns the data manager's table directly.
    ''' </summary>
    Public Function GetPropertiesDisplayNameAndInternalName() As DataTable
        Return oDataComponent.GetPropertiesDisplayNameAndInternalName
    End Function
    Public Function GetPropertyTypeAndInternalName() As DataTable
        Return oDataComponent.GetPropertyTypeAndInternalName
    End Function
    Public Function GetPropertyUnitTypeAndDisplayName() As DataTable
        Return oDataComponent.GetPropertyUnitTypeAndDisplayName
    End Function
    Public Function GetDisplayPropertyWithUnitCategory() As DataTable
        Return oDataComponent.GetDisplayPropertyWithUnitCategory
    End Function
    ''' <summary>
    ''' The three property names are forwarded as separate arguments, in the order given.
    ''' </summary>
    Public Function GetUnitCategorywithInternalNameForDisplayFormat(ByVal prop1 As String, ByVal prop2 As String, ByVal prop3 As String) As DataTable
        Return oDataComponent.GetUnitCategorywithInternalNameForDisplayFormat(prop1, prop2, prop3)
    End Function
    ''' <summary>
    ''' Wraps the data manager's CompTypeExists under a Check name; the Boolean comes back
    ''' unchanged.
    ''' </summary>
    Public Function CheckIfCompTypeExists(ByVal ComponentType As String, ByVal ApplicationID As Integer) As Boolean
        Return oDataComponent.CompTypeExists(ComponentType, ApplicationID)
    End Function
End Class
