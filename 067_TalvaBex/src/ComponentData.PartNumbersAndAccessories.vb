Imports System.Data.SqlClient
Imports System.Text
Imports System.Data
Imports VestLocalization
Imports VESTDataGridViewAutoFilter
Imports HyDrawCAD2024_Utility
Imports HyDrawCADExceptionManager
Imports HyDrawSystem.Utilities
Imports HyDrawSystem.ComponentData.ComponentType
Partial Public Class ComponentData
    Implements IDisposable

    ''' <summary>
    ''' Picks the source with UseWCFService, fetches the table, converts it with
    ''' ChangeTableValuesToCurrentUnit, and returns it; a failed service call returns Nothing
    ''' instead.
    ''' </summary>
    Public Function GetModelsLinkedByPartNumber(ByVal ComponentTypeId As Integer, ByVal manufacturer As String, ByVal PartNumber As String, ByVal SearchCriteria() As String, ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition() As String) As DataTable
        'will get a table with all the models linked to this PartNumber
        Dim dttable As New DataTable
        ' Only the service branch is wrapped in Try, so an exception from the local data manager
        ' is not caught here and reaches the caller.
        If UseWCFService() Then
            Try
                ' The service takes the criteria as separate arguments, so SearchCriteria needs at
                ' least 15 entries on this path; with only 14, reading index 14 throws, the catch
                ' shows the message and the caller receives Nothing.
                Dim Manuf1 As String = SearchCriteria(0)
                Dim ComponentType1 As String = SearchCriteria(1)
                Dim Quantity1 As String = SearchCriteria(2)
                Dim SizeSymbols1 As String = SearchCriteria(3)
                Dim Frames1 As String = SearchCriteria(4)
                Dim Trademarks1 As String = SearchCriteria(5)
                Dim NominalSize1 As String = SearchCriteria(6)
                Dim hydraulicConnectionType1 As String = SearchCriteria(7)
                Dim pressurerating1 As String = SearchCriteria(8)
                Dim FullModelRefText1 As String = SearchCriteria(9)
                Dim modelrefillustration1 As String = SearchCriteria(10)
                Dim sizingCode1 As String = SearchCriteria(11)
                Dim Operatingprincipal1 As String = SearchCriteria(12)
                Dim framesizingcode1 As String = SearchCriteria(13)
                Dim additionalCriteria1 As String = SearchCriteria(14)

                ' SearchCondition likewise needs at least three entries, read by position as
                ' criteria1 to criteria3.
                Dim criteria1 As String = SearchCondition(0)
                Dim criteria2 As String = SearchCondition(1)
                Dim criteria3 As String = SearchCondition(2)

                ' Only the entries at indexes 0–8 of SearchCriteria are sent, followed by
                ' ApplicationID, UnitType and the three conditions; the later criteria values are
                ' read but not passed on.
                dttable = returnClientHyDraw32BitDataService.GetModelsLinkedByPartNumber(ComponentTypeId, manufacturer, PartNumber, Manuf1, ComponentType1, Quantity1, SizeSymbols1, Frames1, Trademarks1, NominalSize1, hydraulicConnectionType1, pressurerating1, ApplicationID, UnitType, criteria1, criteria2, criteria3)

            Catch ex As Exception
                ' The "Error" text and the exception message are joined with no separator, and the
                ' message box blocks until the user closes it.
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' The local data manager takes both arrays whole, so the index reads above do not
            ' apply on this path.
            dttable = oDataComponent.GetModelsLinkedByPartNumber(ComponentTypeId, manufacturer, PartNumber, SearchCriteria, ApplicationID, UnitType, SearchCondition)
        End If
        ' Runs on both branches, but a failed service call has already returned, so Nothing is
        ' never converted.
        ChangeTableValuesToCurrentUnit(dttable, UnitType, objhydarwunits)
        Return dttable

    End Function

    ''' <summary>
    ''' Overload that takes an array of manufacturers; on the local path the whole array goes to the
    ''' data manager's GetLinkedCompDataForApplicatoionByPartNumber.
    ''' </summary>
    Public Function GetLinkedCompDataByPartNumber(ByVal compTypeId As String, ByVal manufacturer() As String, ByVal PartNumber As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCriteria() As String, ByVal SearchCondition() As String, ByVal UnitType As EnumUnitType) As DataTable

        ' This table is what is converted and returned unless the local call below replaces it.
        Dim dttable As New DataTable
        If UseWCFService() Then
            Try
                Dim Manuf1 As String = SearchCriteria(0)
                Dim ComponentType1 As String = SearchCriteria(1)
                Dim Quantity1 As String = SearchCriteria(2)
                Dim SizeSymbols1 As String = SearchCriteria(3)
                Dim Frames1 As String = SearchCriteria(4)
                Dim Trademarks1 As String = SearchCriteria(5)
                Dim NominalSize1 As String = SearchCriteria(6)
                Dim hydraulicConnectionType1 As String = SearchCriteria(7)
                Dim pressurerating1 As String = SearchCriteria(8)
                Dim FullModelRefText1 As String = SearchCriteria(9)
                Dim modelrefillustration1 As String = SearchCriteria(10)
                Dim sizingCode1 As String = SearchCriteria(11)
                Dim Operatingprincipal1 As String = SearchCriteria(12)
                Dim framesizingcode1 As String = SearchCriteria(13)
                Dim additionalCriteria1 As String = SearchCriteria(14)

                ' As in the other lookups, fewer than three SearchCondition entries, or fewer than
                ' 15 SearchCriteria entries, throw into the catch below and end with Nothing.
                Dim criteria1 As String = SearchCondition(0)
                Dim criteria2 As String = SearchCondition(1)
                Dim criteria3 As String = SearchCondition(2)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' Selected when UseWCFService returns False; it receives symbolName and libraryID
            ' alongside the full criteria and condition arrays.
            dttable = oDataComponent.GetLinkedCompDataForApplicatoionByPartNumber(compTypeId, manufacturer, PartNumber, symbolName, libraryID, SearchCriteria, SearchCondition, UnitType)

        End If
        ' Converts the table to the current unit system with objhydarwunits before it is returned.
        ChangeTableValuesToCurrentUnit(dttable, UnitType, objhydarwunits)
        Return dttable


    End Function

    ''' <summary>
    ''' Single-manufacturer overload; apart from the manufacturer type it follows the same path as
    ''' the array overload, with the service used when UseWCFService returns True.
    ''' </summary>
    Public Function GetLinkedCompDataByPartNumber(ByVal compTypeId As String, ByVal manufacturer As String, ByVal PartNumber As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal SearchCriteria() As String, ByVal SearchCondition() As String, ByVal UnitType As EnumUnitType) As DataTable

        Dim dttable As New DataTable
        If UseWCFService() Then
            Try
                Dim Manuf1 As String = SearchCriteria(0)
                Dim ComponentType1 As String = SearchCriteria(1)
                Dim Quantity1 As String = SearchCriteria(2)
                Dim SizeSymbols1 As String = SearchCriteria(3)
                Dim Frames1 As String = SearchCriteria(4)
                Dim Trademarks1 As String = SearchCriteria(5)
                Dim NominalSize1 As String = SearchCriteria(6)
                Dim hydraulicConnectionType1 As String = SearchCriteria(7)
                Dim pressurerating1 As String = SearchCriteria(8)
                Dim FullModelRefText1 As String = SearchCriteria(9)
                Dim modelrefillustration1 As String = SearchCriteria(10)
                Dim sizingCode1 As String = SearchCriteria(11)
                Dim Operatingprincipal1 As String = SearchCriteria(12)
                Dim framesizingcode1 As String = SearchCriteria(13)
                Dim additionalCriteria1 As String = SearchCriteria(14)

                Dim criteria1 As String = SearchCondition(0)
                Dim criteria2 As String = SearchCondition(1)
                Dim criteria3 As String = SearchCondition(2)



                ' The service argument order differs from GetModelsLinkedByPartNumber: symbolName
                ' and libraryID follow PartNumber, and UnitType comes last after the three
                ' conditions rather than before them.
                dttable = returnClientHyDraw32BitDataService.GetLinkedCompDataByPartNumber(compTypeId, manufacturer, PartNumber, symbolName, libraryID, Manuf1, ComponentType1, Quantity1, SizeSymbols1, Frames1, Trademarks1, NominalSize1, hydraulicConnectionType1, pressurerating1, criteria1, criteria2, criteria3, UnitType)


            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' The same data manager method serves both overloads and receives the manufacturer
            ' string in place of the array.
            dttable = oDataComponent.GetLinkedCompDataForApplicatoionByPartNumber(compTypeId, manufacturer, PartNumber, symbolName, libraryID, SearchCriteria, SearchCondition, UnitType)

        End If
        ChangeTableValuesToCurrentUnit(dttable, UnitType, objhydarwunits)
        Return dttable
    End Function

    ''' <summary>
    ''' Fetches components that can act as accessories for a model code, taking its criteria in the
    ''' same positional layout as GetModelsLinkedByPartNumber.
    ''' </summary>
    Public Function GetComponentListAsAccessory(ByVal ComponentTypeId As Integer, ByVal manufacturer As String, ByVal modelCode As String, ByVal SearchCriteria() As String, ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition() As String) As DataTable

        Dim dttable As New DataTable
        If UseWCFService() Then
            Try
                Dim Manuf1 As String = SearchCriteria(0)
                Dim ComponentType1 As String = SearchCriteria(1)
                Dim Quantity1 As String = SearchCriteria(2)
                Dim SizeSymbols1 As String = SearchCriteria(3)
                Dim Frames1 As String = SearchCriteria(4)
                Dim Trademarks1 As String = SearchCriteria(5)
                Dim NominalSize1 As String = SearchCriteria(6)
                Dim hydraulicConnectionType1 As String = SearchCriteria(7)
                Dim pressurerating1 As String = SearchCriteria(8)
                Dim FullModelRefText1 As String = SearchCriteria(9)
                Dim modelrefillustration1 As String = SearchCriteria(10)
                Dim sizingCode1 As String = SearchCriteria(11)
                Dim Operatingprincipal1 As String = SearchCriteria(12)
                Dim framesizingcode1 As String = SearchCriteria(13)
                Dim additionalCriteria1 As String = SearchCriteria(14)

                Dim criteria1 As String = SearchCondition(0)
                Dim criteria2 As String = SearchCondition(1)
                Dim criteria3 As String = SearchCondition(2)

                ' ApplicationID and UnitType sit between pressurerating1 and the conditions, in
                ' the same order as the model lookup call.
                dttable = returnClientHyDraw32BitDataService.GetComponentListAsAccessory(ComponentTypeId, manufacturer, modelCode, Manuf1, ComponentType1, Quantity1, SizeSymbols1, Frames1, Trademarks1, NominalSize1, hydraulicConnectionType1, pressurerating1, ApplicationID, UnitType, criteria1, criteria2, criteria3)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            dttable = oDataComponent.GetComponentListAsAccessory(ComponentTypeId, manufacturer, modelCode, SearchCriteria, ApplicationID, UnitType, SearchCondition)
        End If
        ' Unlike the part-number lookups, this result is returned without a
        ' ChangeTableValuesToCurrentUnit call, so its values stay in the units its source
        ' delivers.
        Return dttable

    End Function

    ''' <summary>
    ''' Always reads from the local data manager whatever UseWCFService returns; AsComponent and
    ''' ByModelCode are forwarded unchanged for the data manager to interpret.
    ''' </summary>
    Public Function GetAccessories(ByVal ComponentTypeId As Integer, ByVal manufacturer() As String, ByVal ModelCode As String, ByVal SearchCriteria() As String, ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition() As String, ByVal AsComponent As Boolean, ByVal ByModelCode As Boolean) As DataTable
        Return oDataComponent.GetAccessories(ComponentTypeId, manufacturer, ModelCode, SearchCriteria, ApplicationID, UnitType, SearchCondition, AsComponent, ByModelCode)

    End Function

    ''' <summary>
    ''' Takes the integer model code ID and returns the table from whichever source UseWCFService
    ''' selects, with Nothing after a failed service call.
    ''' </summary>
    Public Function GetLinkedAccessoryofSameComponentType(ByVal modelCodeID As Integer) As DataTable
        Dim dtTable As New DataTable

        If UseWCFService() Then
            Try
                ' On failure the message box appears and Nothing is returned, so callers must
                ' check for Nothing as well as for an empty table.
                dtTable = returnClientHyDraw32BitDataService.GetLinkedAccessoryofSameComponentType(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            dtTable = oDataComponent.GetLinkedAccessoryofSameComponentType(modelCodeID)
        End If
        Return dtTable
    End Function

    ''' <summary>
    ''' On the local path this calls the data manager's GetLinkedAccessory, and the service path
    ''' calls the service's GetLinkedAccessory.
    ''' </summary>
    Public Function GetLinkedAccessory(ByVal modelCodeID As Integer) As DataTable
        Dim dtTable As New DataTable

        If UseWCFService() Then
            Try
                dtTable = returnClientHyDraw32BitDataService.GetLinkedAccessory(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' Reached only when UseWCFService returns False; exceptions from this call are not
            ' caught here.
            dtTable = oDataComponent.GetLinkedAccessory(modelCodeID)
        End If
        Return dtTable
    End Function

    ''' <summary>
    ''' Sends a whole table of component IDs to the chosen source and returns the common accessory
    ''' properties it reports.
    ''' </summary>
    Public Function GetAccesCommonProperties(ByVal CompIDTable As DataTable) As DataTable
        Dim dtTable As New DataTable

        If UseWCFService() Then
            Try
                ' The DataTable itself is passed to the service, so it must be a table the service
                ' can accept as an argument.
                dtTable = returnClientHyDraw32BitDataService.GetAccesCommonProperties(CompIDTable)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            dtTable = oDataComponent.GetAccesCommonProperties(CompIDTable)
        End If
        Return dtTable
    End Function

    ''' <summary>
    ''' Overload keyed by a component type string; it always goes to the local data manager.
    ''' </summary>
    Public Function GetAccesCommonProperties(ByVal ComponentType As String) As DataTable
        Return oDataComponent.GetAccesCommonProperties(ComponentType)
    End Function


    ''' <summary>
    ''' Always uses the local data manager and takes no filter.
    ''' </summary>
    Public Function GetAllAccesCommonProperties() As DataTable
        Return oDataComponent.GetAllAccesCommonProperties()
    End Function


    ''' <summary>
    ''' Asks the chosen source to change a column's size for the given table, column and data type,
    ''' and returns the Boolean it reports.
    ''' </summary>
    Public Function UpdateTableSize(ByVal TableName As String, ByVal ColumnName As String, ByVal datatype As String, ByVal Size As Double) As Boolean
        Dim oUpdate As Boolean

        If UseWCFService() Then
            Try
                oUpdate = returnClientHyDraw32BitDataService.UpdateTableSize(TableName, ColumnName, datatype, Size)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' In a Boolean function Return Nothing gives False, so a service exception reaches
                ' the caller as False, after the message box has been shown.
                Return Nothing
            End Try
        Else
            ' On the local path the data manager's Boolean result is returned directly and its
            ' exceptions are not caught.
            oUpdate = oDataComponent.UpdateTableSize(TableName, ColumnName, datatype, Size)
        End If

        Return oUpdate
    End Function

    ''' <summary>
    ''' Both filters default to empty strings when left out, and are passed to the data manager
    ''' unchanged.
    ''' </summary>
    Public Function GetCavities(Optional ByVal Definedby As String = "", Optional ByVal Name As String = "") As DataTable
        Return oDataComponent.GetCavities(Definedby, Name)
    End Function
    ''' <summary>
    ''' Always local; returns whatever the data manager reports for GetCavitiesDefinedBy, with no
    ''' unit conversion.
    ''' </summary>
    Public Function GetCavitiesDefinedBy() As DataTable
        Return oDataComponent.GetCavitiesDefinedBy()
    End Function

    ''' <summary>
    ''' Forwards ApplicationID, the component ID and UnitType to the local data manager; the unit
    ''' type goes along with the query, and no ChangeTableValuesToCurrentUnit call follows it.
    ''' </summary>
    Public Function SelectOrificeData(ByVal ApplicationID As Integer, ByVal oCompID As Integer, UnitType As HyDrawSystem.Utilities.EnumUnitType) As DataTable
        Return oDataComponent.SelectOrificeData(ApplicationID, oCompID, UnitType)
    End Function

    ''' <summary>
    ''' Returns the string from the data manager's GetComponentTypeGroupFromCompGroupInternalName
    ''' for the given group name.
    ''' </summary>
    Public Function GetComponentGroupInternalName(ByVal CompGroupName As String) As String
        Return oDataComponent.GetComponentTypeGroupFromCompGroupInternalName(CompGroupName)
    End Function

    ''' <summary>
    ''' Overload that narrows the partial-name search to one application ID; both overloads always
    ''' use the local data manager.
    ''' </summary>
    Public Function GetComponentTypeWithPartialName(ByVal ApplicationId As Integer, ByVal IsSubSystem As Boolean, ByVal PartialCompType As String) As DataTable
        Return oDataComponent.GetComponentTypeWithPartialName(ApplicationId, IsSubSystem, PartialCompType)
    End Function

    ''' <summary>
    ''' Same partial-name search without an application ID; IsSubSystem is forwarded unchanged.
    ''' </summary>
    Public Function GetComponentTypeWithPartialName(ByVal IsSubSystem As Boolean, ByVal PartialCompType As String) As DataTable
        Return oDataComponent.GetComponentTypeWithPartialName(IsSubSystem, PartialCompType)
    End Function

    ''' <summary>
    ''' Returns the ID as a String, exactly as the data manager supplies it, so callers parse it
    ''' themselves if they need a number.
    ''' </summary>
    Public Function GetIdByComponentTypeGroupInternalName(ByVal CompType As String) As String
        Return oDataComponent.GetIdByComponentTypeGroupInternalName(CompType)
    End Function

    ''' <summary>
    ''' Takes an integer group ID and returns the data manager's table of component type IDs for it.
    ''' </summary>
    Public Function GetCompTypeIdByCompTypeGroupId(ByVal CompGrpId As Integer) As DataTable
        Return oDataComponent.GetCompTypeIdByCompTypeGroupId(CompGrpId)
    End Function

End Class
