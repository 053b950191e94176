Option Strict Off
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Imports HyDrawCAD2024_Utility
Imports VestLocalization

Partial Public Class ComponentData
    Implements IDisposable
#Region "Fields"
#End Region
    ''' <summary>
    ''' Updates one property entry of a display-property set. No return type is declared, so under
    ''' Option Strict Off this returns Object: whatever the chosen source returns, or Nothing after
    ''' a service error has been shown.
    ''' </summary>
    Public Function UpdateDisplayPropertyInfo(ByVal displayPropID As Integer, ByVal PropertyID As Integer, ByVal isDesignProp As Boolean, ByVal Prefix As String, ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer)
        ' The flag is read on every call, so changing it affects the next call without a new
        ' instance of this class.
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
            Catch ex As Exception
                ' A service failure is shown to the user in a modal box and swallowed. Exceptions
                ' from the local branch are not caught here and reach the caller.
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.UpdateDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
        End If

    End Function
    ''' <summary>
    ''' Removes the entry keyed by the pair of display-property ID and property index, the same pair
    ''' DisplayPropertyInfoExist checks.
    ''' </summary>
    Public Function DeleteDisplayPropertyInfo(ByVal DisplayPropID As Integer, ByVal PropertyIndex As Integer) As Boolean
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.DeleteDisplayPropertyInfo(DisplayPropID, PropertyIndex)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' A failed service call yields False, so the caller sees the same result as a
                ' delete that reported no success.
                Return False
            End Try
        Else
            Return oDataComponent.DeleteDisplayPropertyInfo(DisplayPropID, PropertyIndex)
        End If

    End Function
    ''' <summary>
    ''' Reports whether an entry with this display-property ID and property index is already stored.
    ''' </summary>
    Public Function DisplayPropertyInfoExist(ByVal DisplayPropID As Integer, ByVal PropertyIndex As Integer) As Boolean
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.DisplayPropertyInfoExist(DisplayPropID, PropertyIndex)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' On a service error the answer is False, so an unreachable service reads as
                ' "entry does not exist".
                Return False
            End Try
        Else
            Return oDataComponent.DisplayPropertyInfoExist(DisplayPropID, PropertyIndex)
        End If
    End Function
    ''' <summary>
    ''' Returns the rows of one display-property set. The result is Nothing after a failed service
    ''' call, so callers must test for Nothing before reading it.
    ''' </summary>
    Public Function GetDisplayPropertyInfo(ByVal displayPropID As Integer) As DataTable
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetDisplayPropertyInfo(displayPropID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetDisplayPropertyInfo(displayPropID)
        End If
    End Function
    ''' <summary>
    ''' Returns the document description table, or Nothing if the service call threw.
    ''' </summary>
    Public Function GetDocumentDescriptions() As DataTable
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetDocumentDescriptions()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetDocumentDescriptions()
        End If
    End Function

    ''' <summary>
    ''' The service exposes this query as GetDocuments_ComponentData, while the local manager uses
    ''' GetDocuments. Both receive the category and the file name in the same order.
    ''' </summary>
    Public Function GetDocuments(ByVal DocCategory As String, ByVal FileName As String) As DataTable
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetDocuments_ComponentData(DocCategory, FileName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetDocuments(DocCategory, FileName)
        End If
    End Function

    ''' <summary>
    ''' Unfiltered list of component type groups from whichever source the flag selects.
    ''' </summary>
    Public Function GetComponentTypeGroup() As DataTable
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeGroup()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetComponentTypeGroup()
        End If
    End Function
    ''' <summary>
    ''' Overload that narrows the groups by application ID and by the accessory and subsystem flags.
    ''' </summary>
    Public Function GetComponentTypeGroup(ApplicationId As Integer, IsAccessory As Boolean, IsSubSystem As Boolean) As DataTable
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeGroup()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' The local manager's overload takes all three filter arguments.
            Return oDataComponent.GetComponentTypeGroup(ApplicationId, IsAccessory, IsSubSystem)
        End If
    End Function
    ''' <summary>
    ''' Looks up a group name for the given component type string. The result is Nothing after a
    ''' service error.
    ''' </summary>
    Public Function GetComponentTypeGroupName(ByVal CompType As String) As String
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeGroupName(CompType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetComponentTypeGroupName(CompType)
        End If
    End Function
    ''' <summary>
    ''' Same lookup as GetComponentTypeGroupName, but it asks each source for the internal name
    ''' instead.
    ''' </summary>
    Public Function GetComponentTypeGroupInternalName(ByVal CompType As String) As String
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeGroupInternalName(CompType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetComponentTypeGroupInternalName(CompType)
        End If
    End Function
    ''' <summary>
    ''' Lists the component types of the group given by its internal name.
    ''' </summary>
    Public Function GetComponentTypeFromComponentGroup(ByVal ComponentGroupInternalName As String) As DataTable
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeFromComponentGroup(ComponentGroupInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetComponentTypeFromComponentGroup(ComponentGroupInternalName)
        End If
    End Function

    ''' <summary>
    ''' Application-scoped variant of the group-to-type lookup.
    ''' </summary>
    Public Function GetComponentTypeFromComponentGroup(ByVal ComponentGroupInternalName As String, ApplicationID As Integer) As DataTable
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetComponentTypeFromComponentGroup(ComponentGroupInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' The local manager has a distinct name for the application-scoped query.
            Return oDataComponent.GetCompTypeFromCompGroupAndAppID(ComponentGroupInternalName, ApplicationID)
        End If
    End Function

    ''' <summary>
    ''' Returns the pump mount table, or Nothing if the service call threw.
    ''' </summary>
    Public Function GetPumpMount() As DataTable
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetPumpMount()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetPumpMount()
        End If
    End Function
    ''' <summary>
    ''' Returns the motor frame size table, or Nothing if the service call threw.
    ''' </summary>
    Public Function GetMotorFrameSize() As DataTable
        If MDataInterface.UseWCFService = True Then
            Try
                Return returnClientHyDraw32BitDataService.GetMotorFrameSize()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetMotorFrameSize()
        End If
    End Function
    ''' <summary>
    ''' Finds adaptors for an FTFLength, frame size, pump mount and application. It then converts
    ''' the numeric values of the resulting table to oUnit, so callers get the unit they ask for
    ''' from either source.
    ''' </summary>
    Public Function SelectPumpMotorAdaptor(ByVal FTFLength As Double, ByVal Framesize As String, ByVal pumpmount As String, appid As Integer, ByVal oUnit As HyDrawCAD2024_Utility.Settings.EnumUnitType) As DataTable
        ' Starts as Nothing so the unit step after the branch can test it, whichever source filled
        ' it.
        Dim oDataTable As DataTable = Nothing
        If MDataInterface.UseWCFService() = True Then
            Try
                oDataTable = returnClientHyDraw32BitDataService.SelectPumpMotorAdaptor(FTFLength, Framesize, pumpmount, appid)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message())
                ' Returning here skips the conversion, because there is no table to convert.
                Return Nothing
            End Try
        Else
            oDataTable = oDataComponent.SelectPumpMotorAdaptor(FTFLength, Framesize, pumpmount, appid)

        End If

        ' The conversion runs after the branch so that both sources go through it. A local source
        ' returning Nothing also skips it, and the same table object is returned after the call.
        If Not oDataTable Is Nothing Then
            MDataInterface.ChangeTableValuesToCurrentUnit(oDataTable, oUnit, objhydarwunits)
        End If
        Return oDataTable
    End Function
    ''' <summary>
    ''' Extended adaptor search that adds manufacturer names, a model code or part number string,
    ''' and parallel SearchCriteria and SearchCondition arrays. IsModelCodeSearch and isItalian are
    ''' further flags, and oUnit again sets the unit of the returned values.
    ''' </summary>
    Public Function SelectPumpMotorAdaptor(ByVal manufacturers As String(), ByVal modelCodeorpartnumber As String, ByVal FTFLength As Double, ByVal Framesize As String, ByVal pumpmount As String, ByVal SearchCriteria As String(), SearchCondition As String(), IsModelCodeSearch As Boolean, appid As Integer, oUnit As HyDrawCAD2024_Utility.Settings.EnumUnitType, isItalian As Boolean) As DataTable
        Dim oDataTable As DataTable = Nothing
        If MDataInterface.UseWCFService() = True Then
            Try
                oDataTable = returnClientHyDraw32BitDataService.SelectPumpMotorAdaptor(FTFLength, Framesize, pumpmount, appid)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message())
                Return Nothing
            End Try
        Else
            ' The local manager receives the whole search set, in a different argument order from
            ' this method's own signature.
            oDataTable = oDataComponent.SelectPumpMotorAdaptor(manufacturers, modelCodeorpartnumber, FTFLength, Framesize, pumpmount, SearchCriteria, SearchCondition, IsModelCodeSearch, appid, isItalian)

        End If

        ' Same null check and unit conversion as the simpler overload, so results of both
        ' overloads come back in oUnit.
        If Not oDataTable Is Nothing Then
            MDataInterface.ChangeTableValuesToCurrentUnit(oDataTable, oUnit, objhydarwunits)
        End If
        Return oDataTable

    End Function
    ''' <summary>
    ''' Returns the symbol names stored for a part number, or Nothing after a service error.
    ''' </summary>
    Public Function GetSymbolNamesFromPartNumber(PartNumber As String) As DataTable
        If MDataInterface.UseWCFService() Then
            Try
                ' The service client is obtained through the same accessor as elsewhere, here
                ' written with explicit parentheses.
                Return returnClientHyDraw32BitDataService().GetSymbolNamesFromPartNumber(PartNumber)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message())
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetSymbolNamesFromPartNumber(PartNumber)

        End If
    End Function
End Class
