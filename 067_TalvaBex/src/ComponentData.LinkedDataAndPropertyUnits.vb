Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Net.Mail
Imports System.ServiceModel
Imports VestLocalization
Imports HyDrawSystem
Imports HyDrawSystem.Utilities
Imports HyDrawDataManagerForApp
Imports Microsoft.Win32
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawCAD2024_Utility
Partial Public Class ComponentData
    Implements IDisposable


#Region "Variables"
    '------------------------------------------------------------------------------------------------------------
    'Comment:Variables declaration of the HyDrawCAD data interface for the HyDrawCADApp
    '------------------------------------------------------------------------------------------------------------

#End Region


#Region "ComponentData Methods"

    'Handle for pipe functions:-----------------------------------------------------------------------------------
    'Comment:Returns datatable whose key value matches with componetType, manufacturerID and modelcode
    '         from Linked Component
    '------------------------------------------------------------------------------------------------------------
    Public Function GetLinkedCompData(ByVal compTypeId As String, ByVal manufacturers() As String, _
                                ByVal modelCode As String, ByVal symbolName As String, _
                                ByVal libraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), _
                                ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As DataTable

        ' This empty table is replaced on both branches; it is not what the method returns when a
        ' back end fails.
        Dim oReturnTable As New DataTable
        'Purpose to use new method which can pass two parameters "Libray Search" and "Application Spcific filters"
        If UseWCFService() = True Then
            Try
                ' SearchCriteria must hold at least 15 entries and SearchCondition at least 3. A
                ' criteria array of length 10, for example, throws IndexOutOfRangeException when
                ' index 10 is read; that exception is caught below, so the user sees a message and
                ' the method returns Nothing.
                Dim sManufacturer As String = SearchCriteria(0)
                Dim sCondition As String = SearchCriteria(1)
                Dim sApplication As String = SearchCriteria(2)
                Dim sRating As String = SearchCriteria(3)
                Dim sSchedule As String = SearchCriteria(4)
                Dim sEndFinish As String = SearchCriteria(5)
                Dim sInletRating As String = SearchCriteria(6)
                Dim sInletConnEnd As String = SearchCriteria(7)
                Dim sOutletConnEnd As String = SearchCriteria(8)
                Dim sSizeRange As String = SearchCriteria(9)
                Dim sActuator As String = SearchCriteria(10)
                Dim sEnclosureRating As String = SearchCriteria(11)
                Dim sPortConn As String = SearchCriteria(12)
                Dim sMaterialTemp As String = SearchCriteria(13)
                Dim sMountingType As String = SearchCriteria(14)
                ' The three condition strings take the last three condition parameters of the
                ' service call, after the criteria fields.
                Dim sAppCondition As String = SearchCondition(0)
                Dim sRepCondition As String = SearchCondition(1)
                Dim sFSrvCondition As String = SearchCondition(2)
                ' This overload sends the whole manufacturers array to the service in one call.
                ' The criteria travel as separate positional strings, so the argument order here
                ' must match the service signature exactly.
                oReturnTable = CType(returnClientHyDraw32BitDataService.GetLinkedCompData_CompTypeID_ManufacturerS( _
                                           compTypeId, manufacturers, modelCode, symbolName, _
                                           libraryID, _
                                           sManufacturer, _
                                           sCondition, _
                                           sApplication, _
                                           sRating, _
                                           sSchedule, _
                                           sEndFinish, _
                                           sInletRating, _
                                           sInletConnEnd, _
                                           sOutletConnEnd, _
                                           sAppCondition, _
                                           sRepCondition, _
                                           sFSrvCondition, _
                                           UnitType), DataTable)
            Catch ex As Exception
                ' Reached for any failure in this block: an array too short, a service fault or a
                ' failed cast to DataTable. Returning here skips the unit conversion.
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' The local store receives the criteria and condition arrays whole rather than
            ' unpacked.
            oReturnTable = oDataComponent.GetLinkedCompData(compTypeId, manufacturers, modelCode, symbolName, libraryID, SearchCriteria, SearchCondition, UnitType)
        End If
        ' Either back end can yield Nothing, because the CType of a null result is Nothing. Such a
        ' result is returned unconverted, so callers must check for Nothing.
        If oReturnTable IsNot Nothing Then
            ChangeTableValuesToCurrentUnit(oReturnTable, UnitType, objhydarwunits)
        End If
        Return oReturnTable
    End Function
    ''' <summary>
    ''' Single-manufacturer overload. It follows the same steps as the array version, but uses the
    ''' service's _Params method and the local GetLinkedCompDataForApplicatoion.
    ''' </summary>
    Public Function GetLinkedCompData(ByVal compTypeId As String, ByVal manufacturer As String, _
                                ByVal modelCode As String, ByVal symbolName As String, _
                                ByVal libraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), _
                                ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As DataTable

        Dim oReturnTable As New DataTable
        'Purpose to use new method which can pass two parameters "Libray Search" and "Application Spcific filters"
        If UseWCFService() = True Then
            Try
                ' The same rule holds here: at least 15 criteria and 3 conditions, or the caught
                ' exception returns Nothing.
                Dim sManufacturer As String = SearchCriteria(0)
                Dim sCondition As String = SearchCriteria(1)
                Dim sApplication As String = SearchCriteria(2)
                Dim sRating As String = SearchCriteria(3)
                Dim sSchedule As String = SearchCriteria(4)
                Dim sEndFinish As String = SearchCriteria(5)
                Dim sInletRating As String = SearchCriteria(6)
                Dim sInletConnEnd As String = SearchCriteria(7)
                Dim sOutletConnEnd As String = SearchCriteria(8)
                Dim sSizeRange As String = SearchCriteria(9)
                Dim sActuator As String = SearchCriteria(10)
                Dim sEnclosureRating As String = SearchCriteria(11)
                Dim sPortConn As String = SearchCriteria(12)
                Dim sMaterialTemp As String = SearchCriteria(13)
                Dim sMountingType As String = SearchCriteria(14)
                Dim sAppCondition As String = SearchCondition(0)
                Dim sRepCondition As String = SearchCondition(1)
                Dim sFSrvCondition As String = SearchCondition(2)
                oReturnTable = CType(returnClientHyDraw32BitDataService.GetLinkedCompData_Params( _
                                           compTypeId, manufacturer, modelCode, symbolName, _
                                           libraryID, _
                                           sManufacturer, _
                                           sCondition, _
                                           sApplication, _
                                           sRating, _
                                           sSchedule, _
                                           sEndFinish, _
                                           sInletRating, _
                                           sInletConnEnd, _
                                           sOutletConnEnd, _
                                           sAppCondition, _
                                           sRepCondition, _
                                           sFSrvCondition, _
                                           UnitType), DataTable)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' The local counterpart of the single-manufacturer service call; the search arrays are
            ' passed through unchanged.
            oReturnTable = oDataComponent.GetLinkedCompDataForApplicatoion(compTypeId, manufacturer, modelCode, symbolName, libraryID, SearchCriteria, SearchCondition, UnitType)
        End If
        ' As in the other overload, the rows are converted to the drawing's unit system in place,
        ' only when a table came back.
        If oReturnTable IsNot Nothing Then
            ChangeTableValuesToCurrentUnit(oReturnTable, UnitType, objhydarwunits)
        End If
        Return oReturnTable
    End Function


    '------------------------------------------------------------------------------------------------------------
    'Comment: Delete the modelcode link from the ModelCodeSymbolLink table
    '------------------------------------------------------------------------------------------------------------
    Public Function DeleteModelCodeSymbolLink(ByVal modelCodeID As Integer) As Boolean
        ' Removes the link by its numeric ID. The overload below removes it by symbol name and
        ' library instead.
        If UseWCFService() = True Then
            Try
                Return CType(returnClientHyDraw32BitDataService.DeleteModelCodeSymbolLink_modelCodeID( _
                           modelCodeID), Boolean)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' A False result can mean either that the service reported False or that the call
                ' threw, so callers cannot tell a refusal from a communication error.
                Return False
            End Try
        Else
            Return oDataComponent.DeleteModelCodeSymbolLink(modelCodeID)
        End If
    End Function
    ''' <summary>
    ''' Removes the link identified by a symbol name within one library, again through whichever
    ''' back end is active.
    ''' </summary>
    Public Function DeleteModelCodeSymbolLink(ByVal SymbolName As String, ByVal LibraryID As Integer) As Boolean
        If UseWCFService() = True Then
            Try
                Return CType(returnClientHyDraw32BitDataService.DeleteModelCodeSymbolLink_SymbolName( _
                           SymbolName, LibraryID), Boolean)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oDataComponent.DeleteModelCodeSymbolLink(SymbolName, LibraryID)
        End If
    End Function
    ''' <summary>
    ''' Unlike the other property readers, this method returns its values without any unit
    ''' conversion on either path.
    ''' </summary>
    Public Function GetComponentDesignProperties(ByVal componentType As String, ByVal applicationType As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As Properties
        If UseWCFService() = True Then

            Try
                Dim oProperties As Properties
                Dim objprop() As HyDrawSystem.PropertySpec
                ' The service returns a plain PropertySpec array, which is wrapped into a
                ' Properties collection below.
                objprop = returnClientHyDraw32BitDataService.GetComponentDesignProperties(componentType, applicationType, UnitType)
                oProperties = New Properties
                ' When the service returns Nothing or an empty array, the method still returns an
                ' empty Properties. Nothing therefore only signals a caught error on this path.
                If objprop IsNot Nothing Then
                    If objprop.Length() > 0 Then
                        For i As Int16 = 0 To objprop.Length() - 1
                            oProperties.AddProperty(objprop(i))
                        Next
                    End If
                End If
                Return oProperties
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' Whatever the local store returns is passed straight back, with no unit conversion.
            Return oDataComponent.GetComponentDesignProperties(componentType, applicationType, UnitType)
        End If
    End Function
    ''' <summary>
    ''' Insert symbol dialogue show the internal names of the component, return the properties based on componentype. These properties are end users do not
    ''' need to modify in Insert window because default value may be driven based on the value of other properties. e.g in Actuator page
    ''' Mounting Base propertie's values are based on Mounting Type property value but on the sheet the properties should display in diff page
    ''' end user dedice whaich one should be used later by IDC dep Integrates together all the actuator data
    ''' This dialogue has only few of properties that are requird when component inserts in drawing
    ''' </summary>
    ''' <param name="componentType"></param>
    ''' <param name="applicationType"></param>
    ''' <param name="UnitType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetComponentDesignPropertiesInsertSymbol(ByVal componentType As String, ByVal applicationType As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As Properties
        ' The collection is created before the branch so the service path always has a target. On
        ' the local path it is replaced by the store's own result.
        Dim oProperties As Properties
        oProperties = New Properties
        If UseWCFService() = True Then

            Try
                Dim objprop() As HyDrawSystem.PropertySpec
                objprop = returnClientHyDraw32BitDataService.GetComponentDesignPropertiesInsertSymbol(componentType, applicationType, UnitType)
                If objprop IsNot Nothing Then
                    If objprop.Length() > 0 Then
                        For i As Int16 = 0 To objprop.Length() - 1
                            oProperties.AddProperty(objprop(i))
                        Next
                    End If
                End If
                ' Converts the collected properties to the current unit system and returns the
                ' converted result; an empty collection is converted just the same.
                Return ChangePropValueToCurrentUnit(oProperties, UnitType, objhydarwunits)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' The local result goes to ChangePropValueToCurrentUnit without a Nothing check,
            ' unlike the table methods above.
            oProperties = oDataComponent.GetComponentDesignPropertiesInsertSymbol(componentType, applicationType, UnitType)
            Return ChangePropValueToCurrentUnit(oProperties, UnitType, objhydarwunits)
        End If

    End Function
    ''' <summary>
    ''' Returns properties of the modelcode specified.
    ''' </summary>
    ''' <param name="CompleteModelcode"></param>
    ''' <param name="UnitType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetModelProperties(ByVal CompleteModelcode As String, ByVal UnitType As Utilities.EnumUnitType) As Properties
        ' Looks up properties for one complete model code through the active back end and converts
        ' them to the current unit system.
        If UseWCFService() = True Then
            Try
                Dim oProperties As Properties
                Dim objprop() As HyDrawSystem.PropertySpec
                objprop = returnClientHyDraw32BitDataService.GetModelProperties(CompleteModelcode, UnitType)
                oProperties = New Properties
                If objprop IsNot Nothing Then
                    If objprop.Length() > 0 Then
                        For i As Int16 = 0 To objprop.Length() - 1
                            oProperties.AddProperty(objprop(i))
                        Next
                    End If
                End If
                ' Conversion applies only after the PropertySpec array has been copied in; a
                ' service fault skips it and returns Nothing.
                Return ChangePropValueToCurrentUnit(oProperties, UnitType, objhydarwunits)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Dim oModelCodeProps As Properties
            ' The local path uses GetModelPropertiesForApplicationNew, so the local and service
            ' results come from differently named queries.
            oModelCodeProps = oDataComponent.GetModelPropertiesForApplicationNew(CompleteModelcode, UnitType)
            Return ChangePropValueToCurrentUnit(oModelCodeProps, UnitType, objhydarwunits)
        End If
    End Function
    ''' <summary>
    ''' Get properties based on component type. and if modelcode is passed then gets values for the propeties
    ''' </summary>
    ''' <param name="componentType"></param>
    ''' <param name="applicationType"></param>
    ''' <param name="UnitType"></param>
    ''' <param name="modelcode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPropertiesInsertSymbol(ByVal componentType As String, ByVal applicationType As String, ByVal UnitType As Utilities.EnumUnitType, Optional ByVal modelcode As String = "") As HyDrawSystem.Properties
        ' The modelcode argument defaults to an empty string and is forwarded unchanged to both
        ' back ends.
        If UseWCFService() = True Then
            Try
                Dim oProperties As Properties
                Dim objprop() As HyDrawSystem.PropertySpec
                ' Both the component type and the optional model code go to the service in a
                ' single call.
                objprop = returnClientHyDraw32BitDataService.GetPropertiesInsertSymbol(componentType, applicationType, UnitType, modelcode)
                oProperties = New Properties
                If objprop IsNot Nothing Then
                    If objprop.Length() > 0 Then
                        For i As Int16 = 0 To objprop.Length() - 1
                            oProperties.AddProperty(objprop(i))
                        Next
                    End If
                End If
                Return ChangePropValueToCurrentUnit(oProperties, UnitType, objhydarwunits)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Dim oModelCodeProps As Properties
            oModelCodeProps = oDataComponent.GetPropertiesInsertSymbol(componentType, applicationType, UnitType, modelcode)
            Return ChangePropValueToCurrentUnit(oModelCodeProps, UnitType, objhydarwunits)
        End If
    End Function
    ''' <summary>
    ''' Returns property UnitName value corresponding to the property InternalName("UnitType") specified
    ''' </summary>
    ''' <param name="InternalName"></param>
    ''' <param name="UnitType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPropertyUnits(ByVal InternalName As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As String
        ' Returns the unit name text for one property internal name. No conversion is applied,
        ' since the result is a label and not a value.
        If UseWCFService() = True Then
            Try
                Return CType(returnClientHyDraw32BitDataService.GetPropertyUnits( _
                           InternalName, UnitType), String)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' On a service error this returns String.Empty rather than Nothing.
                Return String.Empty
            End Try
        Else
            Return oDataComponent.GetPropertyUnits(InternalName, UnitType)
        End If
    End Function

    '--------------------------------------------------------------------------------------------------------------------------------------
    'GetPropertyUnits for Changeing units
    '--------------------------------------------------------------------------------------------------------------------------------------
    Public Function GetPropertyUnitsByCategoryID(ByVal CategoryID As Integer, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As String

        ' The units object is built lazily from the active AutoCAD document, so this method needs
        ' an open document the first time it runs. After that, the cached object is reused even if
        ' another document becomes active.
        If objhydarwunits Is Nothing Then
            Dim acadDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            objhydarwunits = New HyDrawUnits(acadDoc)
        End If
        Dim unts As HyDrawUnits = objhydarwunits
        ' The category lookup goes straight to the units object and never to either data back end.
        Dim oCategory As HyDrawUnits.UnitCategory = unts.Categories.UnitCategory(CategoryID)
        If Not (oCategory Is Nothing) Then
            Dim srtprefunitname As String
            ' Only Imperial selects the imperial primary unit. Every other EnumUnitType value
            ' falls through to the metric one.
            If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                srtprefunitname = oCategory.PrimaryUnitImperial
            Else
                srtprefunitname = oCategory.PrimaryUnitMetric
            End If
            Dim StrUnitName As String
            ' If the preferred internal name matches no unit, or reading DisplayName throws, the
            ' empty Catch leaves StrUnitName as Nothing.
            Try
                StrUnitName = oCategory.UnitByInternalName(srtprefunitname).DisplayName
            Catch
            End Try
            ' The unit's display name is returned when it was found; a failed lookup returns
            ' Nothing.
            If Not StrUnitName Is Nothing Then
                Return StrUnitName
            Else
                Return Nothing
            End If
        Else
            ' An unknown CategoryID also returns Nothing, so callers get Nothing for both a
            ' missing category and a missing unit.
            Return Nothing
        End If

    End Function

#End Region


End Class
