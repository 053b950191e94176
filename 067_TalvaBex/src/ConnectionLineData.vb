Imports HyDrawDataManagerForApp
Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem.Utilities
Imports System.ServiceModel.OperationContextScope
Imports HyDrawSystem
Imports Autodesk.AutoCAD.ApplicationServices.Core

''' <summary>
''' Each public method picks one of two routes at call time. When UseWCFService returns True it
''' forwards to the late-bound service client, and otherwise it forwards to the local data manager
''' oLineData. Methods that read property values or pipe rows then pass the result through the unit
''' conversion helpers, using the units object built in the constructor. The methods near the end of
''' the class call oLineData directly with no route check, so they need the local route, which is
''' the only route on which the constructor creates oLineData.
''' </summary>
Public Class ConnectionLineData
    Implements IDisposable
    ''' <summary>
    ''' Supplies the localized strings for the message boxes and for the application type names that
    ''' the routing methods compare against.
    ''' </summary>
    Private oResManager As ResManager
    ''' <summary>
    ''' Local data manager. The constructor sets it only on the local route, so it stays Nothing
    ''' when the service is used.
    ''' </summary>
    Private oLineData As HyDrawDataManagerForApp.ConnectionLineData
    ''' <summary>
    ''' Guards the service shutdown in Dispose so that it runs once. It is set only on a disposing
    ''' call.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Declared as Object, so every member call on it, including State, Open and Close, is resolved
    ''' at run time by late binding rather than checked at compile time.
    ''' returnClientHyDraw32BitDataService replaces it whenever it is not in a usable state.
    ''' </summary>
    Private clientHyDraw32BitDataService As Object
    Private oShowMessage As Boolean = False
    ''' <summary>
    ''' Created lazily by GetHyDrawGentData and released in Dispose.
    ''' </summary>
    Private oHyDrawData As HyDrawGenData
    ''' <summary>
    ''' Supplies DataPath, the location handed to both the local manager and the service when a
    ''' connection is opened. It is recreated on demand when the client is reopened.
    ''' </summary>
    Private ObjUtility As HyDrawCAD2024_Utility.CUtility = Nothing
    ''' <summary>
    ''' Holds the units of the document that was active when this object was built. Every unit
    ''' conversion in the class uses it, so an instance keeps that document's units even if another
    ''' drawing becomes active later.
    ''' </summary>
    Private objhydarwunits As HyDrawCAD2024_Utility.HyDrawUnits = Nothing
    ''' <summary>
    ''' Releases the service connection first and the local resources second. On the service route
    ''' the server-side connection is closed before the channel, and any error from that call is
    ''' swallowed so the Finally block still closes the channel. oLineData and oHyDrawData are
    ''' released outside the disposing check, so they are released even on a non-disposing call.
    ''' Setting them to Nothing keeps a second call from disposing them twice.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                If UseWCFService() Then
                    If clientHyDraw32BitDataService IsNot Nothing Then
                        Try
                            Try
                                clientHyDraw32BitDataService.CloseConnection_ConnectionLineData()
                            Catch ex As Exception

                            End Try
                        Finally
                            ' Close is attempted only in the Created or Opened state; in any other
                            ' state the channel is left as it is and only the reference is
                            ' dropped.
                            If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Or clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                                clientHyDraw32BitDataService.Close()
                            End If
                        End Try
                    End If
                End If

                ' Dropping the reference makes a later returnClientHyDraw32BitDataService call
                ' build a fresh client rather than reuse the closed one.
                clientHyDraw32BitDataService = Nothing
                disposed = True
            End If
        End If
        If oLineData IsNot Nothing Then
            oLineData.Dispose()
            oLineData = Nothing
        End If
        If oHyDrawData IsNot Nothing Then
            oHyDrawData.Dispose()
            oHyDrawData = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Standard public dispose: runs the full cleanup and tells the garbage collector not to
    ''' finalize this object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Chooses the route once and prepares only that route's connection. A failure to reach the
    ''' service is reported in a message box instead of being thrown, so construction always
    ''' completes, and returnClientHyDraw32BitDataService tries again when the first data call is
    ''' made.
    ''' </summary>
    Public Sub New()
        oResManager = New ResManager
        ObjUtility = New CUtility()
        ' Passing the active document ties every later conversion to that drawing's units. The
        ' False argument is passed to HyDrawUnits unchanged.
        objhydarwunits = New HyDrawUnits(Application.DocumentManager.MdiActiveDocument, False)
        With ObjUtility

            If UseWCFService() Then
                clientHyDraw32BitDataService = New Object()
                Try
                    ' The channel is opened before the connection line store is opened on the
                    ' service side with the data path.
                    clientHyDraw32BitDataService.Open()
                    clientHyDraw32BitDataService.OpenConnection_ConnectionLineData(.DataPath.ToString)
                Catch ex As Exception
                    ' Compares by type name, so the two connection failures (protocol error or
                    ' missing endpoint) get the restart-service message, and any other error shows
                    ' its own text.
                    If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                        MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, oResManager.GetString("HyDrawConnection"))
                    Else
                        MsgBox(oResManager.GetString("Error") & ex.Message)
                    End If
                End Try
            Else
                ' On the local route the data manager opens the store at DataPath directly, with
                ' the utility object and False passed through unchanged.
                oLineData = New HyDrawDataManagerForApp.ConnectionLineData(.DataPath.ToString, ObjUtility, False)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns a client for the next call, repairing or replacing the cached one according to its
    ''' communication state. An Opened client is returned as it is. A Created client is opened, its
    ''' server-side connection is opened, and it is returned. A Faulted client is aborted and a
    ''' Closed one is cleared, and both then fall through to building a new client. Any other state,
    ''' such as Opening or Closing, and any exception while checking also fall through. Example:
    ''' after a network fault the state is Faulted, so Abort runs and a freshly opened client is
    ''' returned. Every service call in the class goes through here.
    ''' </summary>
    Public Function returnClientHyDraw32BitDataService() As Object
        Try
            If Not (clientHyDraw32BitDataService Is Nothing) Then
                If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Then
                    clientHyDraw32BitDataService.Open()
                    If ObjUtility Is Nothing Then
                        ObjUtility = New CUtility()
                    End If
                    With ObjUtility
                        clientHyDraw32BitDataService.OpenConnection_ConnectionLineData(.DataPath.ToString)
                    End With
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Faulted Then
                    ' Abort is used here because Close on a faulted channel throws. The client is
                    ' then rebuilt below.
                    clientHyDraw32BitDataService.Abort()
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Closed Then
                    clientHyDraw32BitDataService = Nothing
                End If
            End If
        Catch ex As Exception
            MsgBox(oResManager.GetString("Error") & ex.Message)
        End Try
        ' Rebuild path, reached when there was no client, when it was faulted or closed, when it
        ' was in another state, or when checking it failed.
        clientHyDraw32BitDataService = Nothing
        clientHyDraw32BitDataService = New Object()
        Try
            clientHyDraw32BitDataService.Open()
            If ObjUtility Is Nothing Then
                ObjUtility = New CUtility()
            End If
            With ObjUtility
                clientHyDraw32BitDataService.OpenConnection_ConnectionLineData(.DataPath.ToString)
            End With
        Catch ex As Exception
            ' The message is shown here, but the client built above is still returned afterwards.
            ' The caller's own Try block then handles whatever its call raises.
            If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, oResManager.GetString("ConnectionData"))
            Else
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End If

        End Try
        ' The return value is never Nothing, because the reference was just replaced.
        Return clientHyDraw32BitDataService
    End Function

    ''' <summary>
    ''' Service errors in this method and in the similar lookups below are shown in a message box
    ''' and turned into a neutral return (Nothing, an empty string or False) instead of being
    ''' thrown. Errors from the local branch are not caught here.
    ''' </summary>
    Public Function GetConnectionTypeData(ByVal internalName As String) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetConnectionTypeData(internalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetConnectionTypeData(internalName)
        End If
    End Function

    ''' <summary>
    ''' Returns the connection types available for the given unit system.
    ''' </summary>
    Public Function GetConnectionTypes(ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetConnectionTypes(UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetConnectionTypes(UnitType)
        End If
    End Function

    ''' <summary>
    ''' Maps a display name to its internal name. On a service error it returns String.Empty,
    ''' whereas most of the string lookups here return Nothing.
    ''' </summary>
    Public Function GetConnectionInternalName(ByVal displayName As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetConnectionInternalName(displayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oLineData.GetConnectionInternalName(displayName)
        End If
    End Function

    ''' <summary>
    ''' Saves a connection line's name, color, line type and weight. LineLayer reaches only the
    ''' local manager, which is also told EnumImportState.Update; the service call takes only the
    ''' first five arguments.
    ''' </summary>
    Public Function UpdateConnectionLine(ByVal internalName As String, ByVal ConnectionName As String, ByVal colorStr As String, ByVal lineType As String, ByVal lineWeight As Double, ByVal LineLayer As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateConnectionLine(internalName, ConnectionName, colorStr, lineType, lineWeight)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLineData.UpdateConnectionLine(internalName, ConnectionName, colorStr, lineType, lineWeight, LineLayer, EnumImportState.Update)
        End If
    End Function

    ''' <summary>
    ''' Gets the connection type's model properties and converts their values to the drawing's
    ''' units. The service returns a PropertySpec array that is copied one entry at a time into a
    ''' new Properties collection, and a null or empty array gives an empty collection. If the
    ''' service call itself throws, oProperties stays Nothing, and Nothing is what gets passed to
    ''' the conversion.
    ''' </summary>
    Public Function GetConnectionProperties(ByVal connectionTypeIntName As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Properties
        Dim oProperties As HyDrawSystem.Properties = Nothing
        If UseWCFService() Then
            Try
                Dim oPropertiesArr As HyDrawSystem.PropertySpec()
                oPropertiesArr = returnClientHyDraw32BitDataService.GetConnectionProperties(connectionTypeIntName, UnitType)
                oProperties = New HyDrawSystem.Properties()
                If Not oPropertiesArr Is Nothing Then
                    If oPropertiesArr.Length > 0 Then
                        For iCount As Int16 = 0 To oPropertiesArr.Length - 1
                            oProperties.AddProperty(oPropertiesArr(iCount))
                        Next
                    End If
                End If
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End Try
        Else
            oProperties = New HyDrawSystem.Properties()
            oProperties = oLineData.GetConnectionPropertiesForApps(connectionTypeIntName, UnitType)
        End If
        ' Both routes share this conversion, so the values come back in the units of the document
        ' captured by objhydarwunits.
        Return ChangePropValueToCurrentUnit(oProperties, UnitType, objhydarwunits)
    End Function
    ''' <summary>
    ''' Same as GetConnectionProperties, but for design properties. It uses the same array copy, and
    ''' the conversion also receives Nothing when the service call throws.
    ''' </summary>
    Public Function GetConnectionDesignProperties(ByVal connectionTypeIntName As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Properties
        Dim oProperties As HyDrawSystem.Properties = Nothing
        If UseWCFService() Then
            Try
                Dim oPropertiesArr As HyDrawSystem.PropertySpec()
                oPropertiesArr = returnClientHyDraw32BitDataService.GetConnectionDesignProperties(connectionTypeIntName, UnitType)
                oProperties = New HyDrawSystem.Properties()
                If Not oPropertiesArr Is Nothing Then
                    If oPropertiesArr.Length > 0 Then
                        For iCount As Int16 = 0 To oPropertiesArr.Length - 1
                            oProperties.AddProperty(oPropertiesArr(iCount))
                        Next
                    End If
                End If
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End Try
        Else
            oProperties = New HyDrawSystem.Properties()
            oProperties = oLineData.GetConnectionDesignPropertiesForApps(connectionTypeIntName, UnitType)
        End If
        Return ChangePropValueToCurrentUnit(oProperties, UnitType, objhydarwunits)
    End Function
    ''' <summary>
    ''' The local manager's method is spelled GetLineTyes. Both routes return the line types table.
    ''' </summary>
    Public Function GetLineTypes() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetLineTypes()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetLineTyes()
        End If
    End Function

    ''' <summary>
    ''' The service operation carries a _Connection suffix while the local manager keeps the plain
    ''' name, so the two names must stay paired when either side changes.
    ''' </summary>
    Public Function GetDisplayableModelProperties() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDisplayableModelProperties_Connection()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDisplayableModelProperties()
        End If
    End Function

    ''' <summary>
    ''' Design counterpart of GetDisplayableModelProperties, with the same suffix pairing.
    ''' </summary>
    Public Function GetDisplayableDesignProperties() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDisplayableDesignProperties_Connection()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDisplayableDesignProperties()
        End If
    End Function
    ''' <summary>
    ''' Creates the general data object on first request and returns the same instance afterwards.
    ''' Dispose releases it.
    ''' </summary>
    Private Function GetHyDrawGentData() As HyDrawGenData
        If oHyDrawData Is Nothing Then
            oHyDrawData = New HyDrawGenData()
        End If
        Return oHyDrawData
    End Function
    ''' <summary>
    ''' Selects pipe or tube sizes for a line type and material that match an inner diameter and
    ''' pressure, then converts the rows to the drawing's units. A service error returns Nothing
    ''' before any conversion. The conversion runs only when at least one row came back, so an empty
    ''' table is returned unchanged.
    ''' </summary>
    Public Function SelectPipeOrTubeByPressureAndID(ByVal LineType As String, ByVal Material As String, ByVal ID As Double, ByVal pressure As Double, ByVal UnitType As EnumUnitType) As DataTable
        Dim oPipeOrTubeData As DataTable = New DataTable
        If UseWCFService() Then
            Try
                oPipeOrTubeData = returnClientHyDraw32BitDataService.SelectPipeOrTubeByPressureAndID(LineType, Material, ID, pressure, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            oPipeOrTubeData = oLineData.SelectPipeOrTubeByPressureAndIDForApps(LineType, Material, ID, pressure, UnitType)
        End If
        If oPipeOrTubeData.Rows.Count > 0 Then
            ChangeTableValuesToCurrentUnitForPipeNTube(oPipeOrTubeData, UnitType, objhydarwunits)
        End If


        Return oPipeOrTubeData
    End Function
    ''' <summary>
    ''' Lists the materials offered for the given line type.
    ''' </summary>
    Public Function GetPipeOrTubeMaterials(ByVal LineType As String) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPipeOrTubeMaterials(LineType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPipeOrTubeMaterials(LineType)
        End If
    End Function

    ''' <summary>
    ''' Returns the display properties table. The local manager names its method
    ''' GetDisplayProperties.
    ''' </summary>
    Public Function GetConnectionDisplayProperties() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetConnectionDisplayProperties()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDisplayProperties()
        End If
    End Function

    ''' <summary>
    ''' Overload keyed by property ID. The string overload below looks the name up by internal name,
    ''' and the service exposes a separate operation for each.
    ''' </summary>
    Public Function GetPropertyDisplayName(ByVal PropertyID As Integer) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyDisplayName_Connection_PropertyID(PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPropertyDisplayName(PropertyID)
        End If
    End Function
    ''' <summary>
    ''' Overload keyed by internal name.
    ''' </summary>
    Public Function GetPropertyDisplayName(ByVal InternalName As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyDisplayName_Connection_InternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPropertyDisplayName(InternalName)
        End If
    End Function

    ''' <summary>
    ''' Returning Nothing from an Integer function yields 0, so a service error reaches the caller
    ''' as ID 0. The same holds for every Integer lookup below.
    ''' </summary>
    Public Function GetConnectionTypeID(ByVal InternalName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetConnectionTypeID(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetConnectionTypeID(InternalName)
        End If
    End Function

    ''' <summary>
    ''' Maps a property's display name to its ID.
    ''' </summary>
    Public Function GetPropertyID(ByVal displayName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyID(displayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPropertyID(displayName)
        End If
    End Function

    ''' <summary>
    ''' Maps a property ID to its internal name.
    ''' </summary>
    Public Function GetPropertyInternalName(ByVal PropertyID As Integer) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyInternalName_Connection(PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPropertyInternalName(PropertyID)
        End If
    End Function

    ''' <summary>
    ''' Maps an internal name to the ID of its display property.
    ''' </summary>
    Public Function GetDisplayPropertyIDByInternalName(ByVal InternalName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDisplayPropertyIDByInternalName_Connection(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDisplayPropertyIDByInternalName(InternalName)
        End If
    End Function
    ''' <summary>
    ''' Design property overload keyed by ID. The service uses a different operation for the string
    ''' overload below.
    ''' </summary>
    Public Function GetDesignPropertyDisplayName(ByVal PropertyID As Integer) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyDisplayName_Connection(PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDesignPropertyDisplayName(PropertyID)
        End If
    End Function
    ''' <summary>
    ''' Design property overload keyed by internal name.
    ''' </summary>
    Public Function GetDesignPropertyDisplayName(ByVal oInternalName As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyDisplayName_Connection_ByInternalName(oInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDesignPropertyDisplayName(oInternalName)
        End If
    End Function

    ''' <summary>
    ''' Maps a design property's display name to its internal name.
    ''' </summary>
    Public Function GetDesignPropertyInternalName(ByVal DisplayName As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyInternalName_Connection_DisplayName(DisplayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDesignPropertyInternalName(DisplayName)
        End If
    End Function

    ''' <summary>
    ''' Overload keyed by ID, with its own service operation.
    ''' </summary>
    Public Function GetDesignPropertyInternalName(ByVal PropertyID As Integer) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyInternalName_Connection_PropID(PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDesignPropertyInternalName(PropertyID)
        End If
    End Function

    ''' <summary>
    ''' Returns the unit category ID of a model property, found by its internal name.
    ''' </summary>
    Public Function GetPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyUnitCategoryID_Connection_ByInternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPropertyUnitCategoryID(InternalName)
        End If
    End Function
    ''' <summary>
    ''' Returns a model property's unit string for the given unit system.
    ''' </summary>
    Public Function GetPropertyUnits(ByVal InternalName As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyUnits_Connection(InternalName, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPropertyUnits(InternalName, UnitType)
        End If
    End Function

    ''' <summary>
    ''' Design counterpart of GetPropertyUnitCategoryID.
    ''' </summary>
    Public Function GetDesignPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyUnitCategoryID_Connection_ByInternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDesignPropertyUnitCategoryID(InternalName)
        End If
    End Function
    ''' <summary>
    ''' Design counterpart of GetPropertyUnits.
    ''' </summary>
    Public Function GetDesignPropertyUnits(ByVal InternalName As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyUnits_Connection(InternalName, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDesignPropertyUnits(InternalName, UnitType)
        End If
    End Function

    ''' <summary>
    ''' Returns the display properties linked to the given connection type ID.
    ''' </summary>
    Public Function GetConnectionLinkedDisplayProperties(ByVal ConnTypeID As Integer) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetConnectionLinkedDisplayProperties(ConnTypeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetConnectionLinkedDisplayProperties(ConnTypeID)
        End If
    End Function


    ''' <summary>
    ''' Returns the details row or rows for one display property ID.
    ''' </summary>
    Public Function GetDisplayPropertyInfo(ByVal displayPropID As Integer) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDisplayPropertyInfo_Connection(displayPropID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDisplayPropertyInfo(displayPropID)
        End If
    End Function


    ''' <summary>
    ''' Returns a model property's data type ID, found by its internal name.
    ''' </summary>
    Public Function GetPropertyDataTypeID(ByVal InternalName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyDataTypeID_Connection_ByInternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetPropertyDataTypeID(InternalName)
        End If
    End Function
    ''' <summary>
    ''' Design counterpart of GetPropertyDataTypeID.
    ''' </summary>
    Public Function GetDesignPropertyDataTypeID(ByVal InternalName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyDataTypeID_Connection_ByInternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLineData.GetDesignPropertyDataTypeID(InternalName)
        End If
    End Function

    ''' <summary>
    ''' Calls the local manager with no route check, so it needs oLineData, which exists only on the
    ''' local route. The same holds for every method from here to the end of the class.
    ''' </summary>
    Public Function GetUnitCategorywithInternalName() As DataTable
        Return oLineData.GetUnitCategorywithInternalName()
    End Function

    ''' <summary>
    ''' Passes the three property names straight through to the local manager.
    ''' </summary>
    Public Function GetUnitCategorywithInternalNameForDisplayFormat(ByVal prop1 As String, ByVal prop2 As String, ByVal prop3 As String) As DataTable
        Return oLineData.GetUnitCategorywithInternalNameForDisplayFormat(prop1, prop2, prop3)
    End Function

    ''' <summary>
    ''' Chooses the model property query by application type and connection type, then converts the
    ''' values to the drawing's units. ApplicationType is trimmed and upper-cased and compared with
    ''' the localized Hydraulic and Pneumatic strings, while ConnectionType is upper-cased but not
    ''' trimmed. Example: " hydraulic " with "External" uses the external query, "Pneumatic" with
    ''' "Internal" uses the internal one, and "Electrical" ignores ConnectionType and uses the
    ''' electrical query. A ConnectionType of " external" with a leading space goes to the internal
    ''' query.
    ''' </summary>
    Public Function GetConnectionModelPropertiesTable(ByVal connectionTypeIntName As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal ApplicationType As String, ByVal ConnectionType As String) As HyDrawSystem.Properties
        Dim oProperties As HyDrawSystem.Properties = Nothing
        oProperties = New HyDrawSystem.Properties()
        ' Or evaluates both comparisons. Both hydraulic and pneumatic lead to the same external or
        ' internal split, and ApplicationType must not be Nothing.
        If ApplicationType.Trim.ToUpperInvariant = oResManager.GetString("Hydraulic").ToUpperInvariant Or ApplicationType.Trim.ToUpperInvariant = oResManager.GetString("Pneumatic").ToUpperInvariant Then
            If ConnectionType.ToUpperInvariant = "EXTERNAL" Then
                oProperties = oLineData.GetConnectionModelPropertiesForAppsExternal(connectionTypeIntName, UnitType)
            Else
                oProperties = oLineData.GetConnectionModelPropertiesForAppsInternal(connectionTypeIntName, UnitType)
            End If
        Else
            oProperties = oLineData.GetConnectionModelPropertiesForAppsElectrical(connectionTypeIntName, UnitType)
        End If
        Return ChangePropValueToCurrentUnit(oProperties, UnitType, objhydarwunits)
    End Function
    ''' <summary>
    ''' Same branching as GetConnectionModelPropertiesTable, but for design properties. The
    ''' electrical branch uses the NewElectrical query.
    ''' </summary>
    Public Function GetConnectionDesignPropertiesNew(ByVal connectionTypeIntName As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal ApplicationType As String, ByVal ConnectionType As String) As HyDrawSystem.Properties

        Dim oProperties As HyDrawSystem.Properties = Nothing
        oProperties = New HyDrawSystem.Properties()
        If ApplicationType.Trim.ToUpperInvariant = oResManager.GetString("Hydraulic").ToUpperInvariant Or ApplicationType.Trim.ToUpperInvariant = oResManager.GetString("Pneumatic").ToUpperInvariant Then
            If ConnectionType.ToUpperInvariant = "EXTERNAL" Then
                oProperties = oLineData.GetConnectionDesignPropertiesForAppsExternal(connectionTypeIntName, UnitType)
            Else
                oProperties = oLineData.GetConnectionDesignPropertiesForAppsInternal(connectionTypeIntName, UnitType)
            End If
        Else
            oProperties = oLineData.GetConnectionDesignPropertiesForAppsNewElectrical(connectionTypeIntName, UnitType)
        End If
        Return ChangePropValueToCurrentUnit(oProperties, UnitType, objhydarwunits)
    End Function
    ''' <summary>
    ''' Same branching as the two methods above, returning the linked display properties for the
    ''' connection type ID as a table with no unit conversion.
    ''' </summary>
    Public Function GetConnectionLinkedDisplayPropertiesNew(ByVal ConnTypeID As Integer, ByVal ApplicationType As String, ByVal ConnectionType As String) As DataTable
        If ApplicationType.Trim.ToUpperInvariant = oResManager.GetString("Hydraulic").ToUpperInvariant Or ApplicationType.Trim.ToUpperInvariant = oResManager.GetString("Pneumatic").ToUpperInvariant Then
            If ConnectionType.ToUpperInvariant = "EXTERNAL" Then
                Return oLineData.GetConnectionLinkedDisplayPropertiesExternal(ConnTypeID)
            Else
                Return oLineData.GetConnectionLinkedDisplayPropertiesInternal(ConnTypeID)
            End If
        Else
            Return oLineData.GetConnectionLinkedDisplayPropertiesNewElectrical(ConnTypeID)
        End If
    End Function
    ''' <summary>
    ''' Returns the display properties of a connection type for the given line type ID.
    ''' </summary>
    Public Function GetConnectionLinkedDisplayPropertiesPhysicalConnectionChanged(ByVal ConnTypeID As Integer, LineTypeID As Integer) As DataTable
        Return oLineData.GetConnectionLinkedDisplayPropertiesPhysicalConnectionChanged(ConnTypeID, LineTypeID)
    End Function

    ''' <summary>
    ''' Has no As clause, so the declared return type is Object, although the value is the converted
    ''' Properties collection.
    ''' </summary>
    Public Function GetModelPropertiesForPhysicalConnectionChanged(ByVal UnitType As EnumUnitType, ByVal LineType As String)
        Dim oProperties As HyDrawSystem.Properties = Nothing
        oProperties = New HyDrawSystem.Properties()
        oProperties = oLineData.GetConnectionModelPropertiesForPhysicalConnectionChanged(UnitType, LineType)
        Return ChangePropValueToCurrentUnit(oProperties, UnitType, objhydarwunits)
    End Function
    ''' <summary>
    ''' Design counterpart of GetModelPropertiesForPhysicalConnectionChanged. It also returns Object
    ''' in declaration.
    ''' </summary>
    Public Function GetDesignPropertiesForPhysicalConnectionChanged(ByVal UnitType As EnumUnitType, ByVal LineType As String)

        Dim oProperties As HyDrawSystem.Properties = Nothing
        oProperties = New HyDrawSystem.Properties()

        oProperties = oLineData.GetConnectionDesignPropertiesForPhysicalConnectionChanged(UnitType, LineType)
        Return ChangePropValueToCurrentUnit(oProperties, UnitType, objhydarwunits)
    End Function
    ''' <summary>
    ''' Returns the display properties for the line type, with no unit conversion.
    ''' </summary>
    Public Function GetDisplayPropertiesForPhysicalConnectionChanged(ByVal LineType As String) As DataTable
        Return oLineData.GetConnectionDisplayPropertiesPhysicalConnectionChanged(LineType)
    End Function


    ''' <summary>
    ''' Lists all pipes or tubes for the line type and material and converts them to the drawing's
    ''' units. Unlike the pressure-based selection, a Nothing from the manager is returned as
    ''' Nothing instead of being counted.
    ''' </summary>
    Public Function SelectPipeOrTube(ByVal LineType As String, ByVal Material As String, ByVal UnitType As EnumUnitType) As DataTable
        Dim oPipeOrTubeData As DataTable = New DataTable
        oPipeOrTubeData = oLineData.GetPipesOrTubes(LineType, Material)
        If Not oPipeOrTubeData Is Nothing Then
            If oPipeOrTubeData.Rows.Count > 0 Then
                ChangeTableValuesToCurrentUnitForPipeNTube(oPipeOrTubeData, UnitType, objhydarwunits)
            End If
        End If
        Return oPipeOrTubeData
    End Function

    ''' <summary>
    ''' Dim restrict(3) creates four slots. Only index 2 is set to the table name, and the others
    ''' stay Nothing so that they don't narrow the ADO.NET GetSchema query. The table exists when at
    ''' least one schema row comes back. Because it reads oLineData's own connection, it needs the
    ''' local route.
    ''' </summary>
    Public Function CheckIfTableExists(ByVal TableName As String) As Boolean
        Dim oConnectionProperties As DataTable
        Dim restrict(3) As String
        restrict(2) = TableName
        oConnectionProperties = oLineData.oConn.GetSchema("Tables", restrict)
        If oConnectionProperties.Rows.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns whatever the manager reads for the line ID from the named table, typed as Object.
    ''' </summary>
    Public Function GetValueOfOtherProperties(ByVal TableName As String, ByVal LineID As Integer) As Object
        Return oLineData.GetValueOfOtherProperties(TableName, LineID)
    End Function
    ''' <summary>
    ''' Maps a line type name to its ID.
    ''' </summary>
    Public Function GetLineTypeID(ByVal LineType As String) As Integer
        Return oLineData.GetLineTypeID(LineType)
    End Function

    ''' <summary>
    ''' Has no As clause, so it returns Object.
    ''' </summary>
    Public Function GetConnectionDisplayName(ByVal ConnInternalName As String)
        Return oLineData.GetConnectionDisplayName(ConnInternalName)
    End Function
    ''' <summary>
    ''' The ID is converted with CStr before being passed, so 12 becomes "12". The method returns
    ''' Object because it has no As clause.
    ''' </summary>
    Public Function CheckConnTypeLinkWithPhysicalConnectionType(ByVal ConnTypeID As Integer, ByVal LineTypeID As Integer)
        Return oLineData.IsConnTypeLinkedToPhysicalConnectionType(CStr(ConnTypeID), LineTypeID)
    End Function
    ''' <summary>
    ''' Runs the same query and conversion as GetModelPropertiesForPhysicalConnectionChanged, but is
    ''' declared to return Properties.
    ''' </summary>
    Public Function GetModelPropertiesForUpdateProperties(ByVal UnitType As EnumUnitType, ByVal LineType As String) As HyDrawSystem.Properties
        Dim oProperties As HyDrawSystem.Properties = Nothing
        oProperties = New HyDrawSystem.Properties()
        oProperties = oLineData.GetConnectionModelPropertiesForPhysicalConnectionChanged(UnitType, LineType)
        Return ChangePropValueToCurrentUnit(oProperties, UnitType, objhydarwunits)
    End Function
    ''' <summary>
    ''' Runs the same query and conversion as GetDesignPropertiesForPhysicalConnectionChanged, but
    ''' is declared to return Properties.
    ''' </summary>
    Public Function GetDesignPropertiesForUpdateProperties(ByVal UnitType As EnumUnitType, ByVal LineType As String) As HyDrawSystem.Properties
        Dim oProperties As HyDrawSystem.Properties = Nothing
        oProperties = New HyDrawSystem.Properties()
        oProperties = oLineData.GetConnectionDesignPropertiesForPhysicalConnectionChanged(UnitType, LineType)
        Return ChangePropValueToCurrentUnit(oProperties, UnitType, objhydarwunits)
    End Function
    ''' <summary>
    ''' Same call as GetDisplayPropertiesForPhysicalConnectionChanged.
    ''' </summary>
    Public Function GetDisplayPropertiesForUpdateProperties(ByVal LineType As String) As DataTable
        Return oLineData.GetConnectionDisplayPropertiesPhysicalConnectionChanged(LineType)
    End Function
    ''' <summary>
    ''' Maps a line type name to its internal name.
    ''' </summary>
    Public Function GetLineTypeInternalName(ByVal LineType As String) As String
        Return oLineData.GetLineTypeInternalName(LineType)
    End Function
    ''' <summary>
    ''' Takes an array of internal names and returns their unit category IDs as one table.
    ''' </summary>
    Public Function GetPropertyUnitCategoryIDFromInternalName(ByVal InternalName() As String) As DataTable
        Return oLineData.GetPropertyUnitCategoryIDFromInternalName(InternalName)
    End Function
    ''' <summary>
    ''' Overload that also passes the oProperties string array to the manager. The null check and
    ''' the conversion match the overload above.
    ''' </summary>
    Public Function SelectPipeOrTube(ByVal LineType As String, ByVal Material As String, ByVal UnitType As EnumUnitType, ByVal oProperties() As String) As DataTable
        Dim oPipeOrTubeData As DataTable = New DataTable
        oPipeOrTubeData = oLineData.GetPipesOrTubes(LineType, Material, oProperties)
        If Not oPipeOrTubeData Is Nothing Then
            If oPipeOrTubeData.Rows.Count > 0 Then
                ChangeTableValuesToCurrentUnitForPipeNTube(oPipeOrTubeData, UnitType, objhydarwunits)
            End If
        End If
        Return oPipeOrTubeData
    End Function
    ''' <summary>
    ''' Passes a table of display property IDs and returns their details.
    ''' </summary>
    Public Function GetDisplayPropertyInfoWithPropDetails(ByVal displayPropID As DataTable) As DataTable
        Return oLineData.GetDisplayPropertyInfoWithPropDetails(displayPropID)
    End Function
    ''' <summary>
    ''' Returns the local manager's answer to whether the internal name belongs to a design
    ''' property.
    ''' </summary>
    Public Function isDesignProperty(ByVal internalName As String) As Boolean
        Return oLineData.isDesignProperty(internalName)
    End Function
End Class
