Option Strict Off
Imports Microsoft.VisualBasic.ControlChars
Imports VestLocalization.ResManager
Imports System.ServiceModel

Partial Public Class ComponentData
    Implements IDisposable

#Region "Component"

    ''' <summary>
    ''' Like the other readers, picks the remote service or the local manager through UseWCFService;
    ''' a service exception is shown in a message box and turns into Nothing, so callers must handle
    ''' a Nothing table.
    ''' </summary>
    Function GetModelPropertyValues(ByVal PropInternalName As String) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetModelPropertyValues(PropInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetModelPropertyValues(PropInternalName, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Reads the custom properties of a component type, then appends the unit to each numeric
    ''' property's DisplayName in place, using the imperial or metric primary unit chosen by
    ''' UnitType.
    ''' </summary>
    Public Function GetCompCustProperty(ByVal comTypeId As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As DataTable
        Dim dt As New DataTable
        If UseWCFService() Then
            Try
                dt = returnClientHyDraw32BitDataService.GetCompCustProperty(comTypeId)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            dt = oDataComponent.GetCompCustProperty(comTypeId)
        End If

        ' The units object is built from whichever AutoCAD document is active at the first call
        ' and reused afterwards.
        If objhydarwunits Is Nothing Then
            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(doc, False)
        End If

        Dim objunits As HyDrawCAD2024_Utility.HyDrawUnits = objhydarwunits
        Dim objunityCat As HyDrawCAD2024_Utility.HyDrawUnits.Units = objunits.Categories
        Dim UnitCatID As Integer
        ' We also need to change the display name by adding unit at the end of display name.
        oHyDrawData = MDataInterface.GetHyDrawGentData
        ' Rows are edited in place, so the returned table is the same one the service or local
        ' manager produced.
        For iRow As Integer = 0 To dt.Rows.Count - 1
            Dim sInternalName As String = CStr(dt.Rows(iRow)("InternalName"))
            Dim sDataTypeString As String = CStr(dt.Rows(iRow)("PropertyDataType"))
            ' PropertyDataType comes back as text and must parse as an integer, or CInt throws
            ' before any unit is looked up.
            Dim iDataType As Integer = CInt(sDataTypeString)
            Dim sUnitInternalName As String
            If IsNumericPropertyByDataType(iDataType) Then
                UnitCatID = CInt(dt.Rows(iRow)("UnitCategory"))
                ' A category of zero or less, or an ID the catalog does not know, leaves the row
                ' unchanged.
                If UnitCatID > 0 Then
                    If objunityCat.UnitCategoryExistByID(UnitCatID) Then
                        If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                            sUnitInternalName = objunityCat.UnitCategory(UnitCatID).PrimaryUnitImperial
                        Else
                            sUnitInternalName = objunityCat.UnitCategory(UnitCatID).PrimaryUnitMetric
                        End If
                        ' Any failure while looking up the unit by internal name is swallowed, so
                        ' a row with a bad unit setup keeps its plain display name.
                        Try
                            Dim sUnitDisName As String = objunityCat.UnitCategory(UnitCatID).UnitByInternalName(sUnitInternalName).DisplayName
                            ' Example: DisplayName "Length" with a metric primary unit whose
                            ' display name is "mm" becomes "Length {mm}"; a blank or
                            ' whitespace-only unit name adds nothing.
                            If sUnitDisName.Trim <> "" Then
                                dt.Rows(iRow).Item("DisplayName") = dt.Rows(iRow).Item("DisplayName") & " {" & sUnitDisName & "}"
                            End If
                        Catch
                        End Try
                    End If
                End If
            End If
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Reads the properties common to accessories of an application, then converts the table's
    ''' values to the requested unit system.
    ''' </summary>
    Public Function GetCompAccesCommonProperty(ByVal AppID As Integer, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As DataTable
        ' Assigning to the function name sets the return value; later assignments replace it, so
        ' the conversion below runs on whichever table was fetched.
        GetCompAccesCommonProperty = New DataTable()
        If UseWCFService() Then
            Try
                ' The service receives UnitType as well, while the local call below does not.
                GetCompAccesCommonProperty = returnClientHyDraw32BitDataService.GetCompAccesCommonProperty(AppID, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' Returning here skips the unit conversion, so a service error yields Nothing and
                ' not an empty table.
                Return Nothing
            End Try
        Else
            GetCompAccesCommonProperty = oDataComponent.GetAccesCommonProperties(AppID)
        End If
        ' Converts in place using the cached units catalog, which is only assigned in
        ' GetCompCustProperty.
        ChangeTableValuesToCurrentUnit(GetCompAccesCommonProperty, UnitType, objhydarwunits)
    End Function

    ''' <summary>
    ''' Returns the common component properties for an application without any unit handling.
    ''' </summary>
    Public Function GetCompCommonProperty(ByVal AppID As Integer) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetCompCommonProperty(AppID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetCommonProperties(AppID)
        End If
    End Function

    ''' <summary>
    ''' On a service error the user sees the message and the result is False, the same as when the
    ''' property is not linked.
    ''' </summary>
    Public Function IsPropertyLinkedToComponentType(ByVal ComponentType As String, ByVal PropertyID As Integer, ByVal ApplicationID As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsPropertyLinkedToComponentType(ComponentType, PropertyID, ApplicationID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oDataComponent.IsPropertyLinkedToComponentType(ComponentType, PropertyID, ApplicationID)
        End If
    End Function


    ''' <summary>
    ''' Plain pass-through of the property list; no display names or values are changed.
    ''' </summary>
    Public Function GetProperties() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetProperties()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetProperties()
        End If
    End Function

    Public Function GetDesignProperties() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignProperties()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetDesignProperties()
        End If
    End Function

    ''' <summary>
    ''' Accessories linked to a model code ID, fetched from the service or the local manager.
    ''' </summary>
    Public Function GetLinkAccessoryData(ByVal modelCodeID As Integer) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetLinkAccessoryData(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetLinkAccessoryData(modelCodeID)
        End If
    End Function

    ''' <summary>
    ''' Documents linked to a model code ID, fetched from the service or the local manager.
    ''' </summary>
    Public Function GetLinkDocs(ByVal modelCodeID As Integer) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetLinkDocs(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetLinkDocs(modelCodeID)
        End If
    End Function

    Public Function GetComponentCategories() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetComponentCategories()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetComponentCategories()
        End If
    End Function

    ''' <summary>
    ''' Symbol names looked up by base model; service errors become Nothing after a message box.
    ''' </summary>
    Public Function GetSymbolNamesFromBaseModel(ByVal baseModel As String) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetSymbolNamesFromBaseModel(baseModel)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetSymbolNamesFromBaseModel(baseModel)
        End If
    End Function

    Public Function GetSymbolNamesFromModelCode(ByVal ModelCode As String) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetSymbolNamesFromModelCode(ModelCode)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetSymbolNamesFromModelCode(ModelCode)
        End If
    End Function

    ''' <summary>
    ''' Has no service branch, so it always reads from the local data manager whatever UseWCFService
    ''' returns.
    ''' </summary>
    Public Function GetSymbolNamesFromPartialModelCode(ByVal ModelCode As String) As DataTable
        Return oDataComponent.GetSymbolNamesFromPartialModelCode(ModelCode)
    End Function


    ''' <summary>
    ''' The service exposes the two GetPermanentProperty overloads under separate operation names;
    ''' this one selects by model code ID.
    ''' </summary>
    Public Function GetPermanentProperty(ByVal modelCodeID As Integer) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPermanentProperty_modelCodeID(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetPermanentProperty(modelCodeID)
        End If
    End Function
    ''' <summary>
    ''' Selects permanent properties by component type and application ID.
    ''' </summary>
    Public Function GetPermanentProperty(ByVal CompType As String, ApplicationID As Integer) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPermanentProperty_CompType_ApplicationID(CompType, ApplicationID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetPermanentProperty(CompType, ApplicationID)
        End If
    End Function

    ''' <summary>
    ''' Reads the linked data for one component (type, manufacturer, model code, symbol, library)
    ''' and converts its values to the unit system given by UnitType.
    ''' </summary>
    Public Function GetLinkedCompData(ByVal compTypeId As String, ByVal manufacturer As String, ByVal modelCode As String,
                                                                      ByVal symbolName As String, ByVal libraryID As Integer,
                                                                      ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As DataTable
        Dim dt As New DataTable
        If UseWCFService() Then
            Try
                ' The service takes compTypeId as text, and UnitType is passed to both paths.
                dt = returnClientHyDraw32BitDataService.GetLinkedCompData_CompTypeID_Manufacturer(compTypeId, manufacturer, modelCode, symbolName, libraryID, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' The local manager needs an integer type ID, so compTypeId must be numeric text;
            ' otherwise CInt throws, and no handler here catches it.
            dt = oDataComponent.GetLinkedCompData(CInt(compTypeId), manufacturer, modelCode, symbolName, libraryID, UnitType)
        End If

        'change unit selections to metric or imperial
        If dt IsNot Nothing Then ChangeTableValuesToCurrentUnit(dt, UnitType, objhydarwunits)

        ' Nothing on a service error; otherwise the converted table.
        Return dt
    End Function

#End Region

End Class
