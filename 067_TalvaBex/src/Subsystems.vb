Option Explicit On

Imports Autodesk.AutoCAD.ApplicationServices
Imports System.ServiceModel.Description
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Reflection
Imports HyDrawSystem
Imports HyDrawSystem.Utilities
Imports VestLocalization.ResManager
Imports Microsoft.VisualBasic
Imports System.Runtime.CompilerServices
Imports System.Security.Permissions
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.ServiceModel.Dispatcher
Imports System.Data.OleDb
Imports System

''' <summary>
''' Fronts the subsystem catalogue with one API that sends every call either to an in-process
''' SubSystemsData object or to a late-bound 32-bit service client, chosen by UseWCFService. The
''' constructor opens whichever backend applies, returnClientHyDraw32BitDataService reopens or
''' rebuilds the service connection on demand, and Dispose closes both. Read methods that return
''' tables or property sets pass numeric values through HyDrawGenData to convert them from database
''' units into the caller's imperial or metric units, and they tag names with the unit; AddSubSystem
''' converts values back before writing. Most service failures are shown in a message box and
''' answered with an empty or default result.
''' </summary>
Public Class Subsystems
    Implements IDisposable

    ''' <summary>
    ''' Title for the message box shown when the service endpoint can't be reached; loaded once in
    ''' the constructor from the localized resources.
    ''' </summary>
    Private msgCaption As String
    ''' <summary>
    ''' In-process data manager, set only when UseWCFService is false at construction and left
    ''' Nothing in service mode, so every local branch depends on that answer staying the same.
    ''' </summary>
    Private oSubsystemsData As HyDrawDataManagerForApp.SubSystemsData
    ''' <summary>
    ''' Service client, declared without a type, so every member call on it (Open, State, the data
    ''' calls) is bound at run time. returnClientHyDraw32BitDataService replaces it when its channel
    ''' is faulted, closed or in any state other than Created or Opened.
    ''' </summary>
    Private clientHyDraw32BitDataService
    ''' <summary>
    ''' Guards the disposing branch of Dispose so the service connection is closed once even if
    ''' Dispose is called again.
    ''' </summary>
    Private disposed As Boolean = False
    Private oResManager As New VestLocalization.ResManager
    ''' <summary>
    ''' Source of SubSystemDataPath and DataPath, the pair passed to both backends when they open
    ''' the subsystem data.
    ''' </summary>
    Dim objUtility As HyDrawCAD2024_Utility.CUtility = Nothing
    ''' <summary>
    ''' Unit catalogue used by every display conversion; each converting method recreates it only
    ''' when it is Nothing.
    ''' </summary>
    Private objhydarwunits As HyDrawCAD2024_Utility.HyDrawUnits = Nothing
    Public Sub New()
        msgCaption = oResManager.GetString("HyDrawSubSystems")
        objUtility = New HyDrawCAD2024_Utility.CUtility
        With objUtility
            ' Built from the drawing active at construction. Later methods rebuild it only when it
            ' is Nothing, so this same HyDrawUnits object serves every later conversion made by
            ' this instance.
            objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)


            ' Only one backend is opened: the service client here or the local manager in the Else
            ' branch. Every method later asks UseWCFService again and touches only the matching
            ' field.
            If UseWCFService() Then
                clientHyDraw32BitDataService = New Object

                Try
                    ' The channel is opened before OpenConnection_SubSystemsData because the data
                    ' call travels over it. The two paths are the same ones the local branch
                    ' passes to SubSystemsData.
                    clientHyDraw32BitDataService.Open()
                    clientHyDraw32BitDataService.OpenConnection_SubSystemsData(.SubSystemDataPath, .DataPath.ToString)
                Catch oEx As Exception
                    ' Exception types are matched by name, so only those two exact types get the
                    ' localized restart-the-service message; anything else shows the generic error
                    ' text with the exception message. The constructor completes either way, and
                    ' later calls try to reconnect through returnClientHyDraw32BitDataService.
                    If oEx.GetType().Name = "ProtocolException" Or oEx.GetType().Name = "EndpointNotFoundException" Then
                        MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
                    Else
                        MsgBox(oResManager.GetString("Error") & oEx.Message)
                    End If

                End Try
            Else
                ' objUtility and the trailing 0 are passed straight to SubSystemsData; the paths
                ' match those sent to the service in the other branch.
                oSubsystemsData = New HyDrawDataManagerForApp.SubSystemsData(.SubSystemDataPath, .DataPath.ToString, objUtility, 0)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sends CloseConnection_SubSystemsData before closing the channel, and does the Close in
    ''' Finally so the channel is closed even if that call fails. The local manager is disposed
    ''' whether or not disposing is True.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                If UseWCFService() Then
                    If Not (clientHyDraw32BitDataService Is Nothing) Then
                        Try
                            clientHyDraw32BitDataService.CloseConnection_SubSystemsData
                        Catch ex As Exception
                            MsgBox("Error Dispose SubSystem")

                        Finally
                            ' Close is attempted only in the Created or Opened state; a Faulted or
                            ' already closed channel is left alone, since WCF's Close throws on a
                            ' faulted channel.
                            If (clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created) Or (clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened) Then
                                clientHyDraw32BitDataService.Close()
                            End If

                        End Try
                    End If
                End If
                ' Cleared even in local mode, where it is already Nothing; the disposed flag is
                ' set only on this disposing path.
                clientHyDraw32BitDataService = Nothing
                Disposed = True
            End If
        End If
        ' Runs on every call, including repeats; the Nothing check and the reset make a second
        ' Dispose harmless.
        If oSubsystemsData IsNot Nothing Then
            oSubsystemsData.Dispose()
            oSubsystemsData = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Public entry point; GC.SuppressFinalize follows the standard dispose pattern so no
    ''' finalization runs for an instance already disposed.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)

        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Returns a usable service client: an Opened client is reused as is, and a Created one is
    ''' opened and its data connection opened here. A Faulted client is aborted and a Closed one
    ''' dropped; those, like any other state, fall through to building a new client. Every service
    ''' branch calls this before each call, so a channel lost between calls is rebuilt;
    ''' GetDrawingName calls it twice in a row. The return type is undeclared, so callers bind to
    ''' the result late.
    ''' </summary>
    Public Function returnClientHyDraw32BitDataService()

        Try
            If Not clientHyDraw32BitDataService Is Nothing Then
                If (clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened) Then
                    Return clientHyDraw32BitDataService
                ElseIf (clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created) Then
                    clientHyDraw32BitDataService.Open()

                    ' objUtility is recreated if Nothing so the data paths are always available
                    ' for OpenConnection_SubSystemsData.
                    If objUtility Is Nothing Then
                        objUtility = New HyDrawCAD2024_Utility.CUtility
                    End If
                    With objUtility
                        clientHyDraw32BitDataService.OpenConnection_SubSystemsData(.SubSystemDataPath, .DataPath.ToString)
                    End With

                    Return clientHyDraw32BitDataService
                ElseIf (clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Faulted) Then
                    ' Abort releases the faulted channel without the exception Close would raise;
                    ' control then falls through to the rebuild below.
                    clientHyDraw32BitDataService.Abort()
                ElseIf (clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Closed) Then
                    clientHyDraw32BitDataService = Nothing
                End If
            End If
        Catch ex As Exception
            ' A failure while inspecting or reopening the old client is shown and then passed
            ' over; the code below still builds a fresh client.
            MsgBox(oResManager.GetString("Error") & ex.Message)
        End Try

        clientHyDraw32BitDataService = Nothing
        ' From here a new client is opened and connected in the same order as in the constructor.
        clientHyDraw32BitDataService = New Object

        Try
            clientHyDraw32BitDataService.Open()

            If objUtility Is Nothing Then
                objUtility = New HyDrawCAD2024_Utility.CUtility
            End If
            With objUtility
                clientHyDraw32BitDataService.OpenConnection_SubSystemsData(.SubSystemDataPath, .DataPath.ToString)
            End With

            Return clientHyDraw32BitDataService
        Catch oEx As Exception
            ' Same name-based choice of message as the constructor. After reporting, the client is
            ' still returned, and the caller's own Try/Catch handles whatever its next call
            ' raises.
            If oEx.GetType().Name = "ProtocolException" Or oEx.GetType().Name = "EndpointNotFoundException" Then
                MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
            Else
                MsgBox(oResManager.GetString("Error") & oEx.Message)
            End If

        End Try

        Return clientHyDraw32BitDataService
    End Function

    ''' <summary>
    ''' Looks up a category's ID by name through the active backend. A service failure is shown and
    ''' Nothing is returned, which in an Integer function becomes 0.
    ''' </summary>
    Public Function GetCategoryID(ByVal CategoryName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetCategoryID(CategoryName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetCategoryID(CategoryName)
        End If
    End Function

    ''' <summary>
    ''' Resolves the model code to a subsystem ID and then fetches that subsystem's drawing name;
    ''' both backends take the same two steps. On the service path each step fetches the client
    ''' again, and a failure in either step yields String.Empty.
    ''' </summary>
    Public Function GetDrawingName(ByVal ModelCode As String) As String
        If UseWCFService() Then
            Try
                Dim subsystemId As Integer = returnClientHyDraw32BitDataService.GetSubsystemID(ModelCode)
                Return returnClientHyDraw32BitDataService.GetDrawingName_SubSystemID(subsystemId)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Dim SubSystemID As Integer = oSubsystemsData.GetSubsystemID(ModelCode)
            Return oSubsystemsData.GetDrawingName(SubSystemID)
        End If
    End Function

    ''' <summary>
    ''' Returns the category table as the backend produces it, without unit conversion; Nothing on a
    ''' service failure.
    ''' </summary>
    Public Function GetCategory() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetCategory
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetCategory
        End If
    End Function

    ''' <summary>
    ''' Runs the backend search with up to three property filters, each a property name and two
    ''' values, then rewrites numeric columns for display. Each column named after a numeric
    ''' property with a positive, known unit category is renamed to include the display name of its
    ''' primary unit, and its parseable cells are converted from the database unit into that unit.
    ''' For example, a column Bore whose unit shows as mm becomes Bore {mm}. A failure during this
    ''' pass returns Nothing without a message.
    ''' </summary>
    Public Function SearchSubSystems(ByVal CategoryName As String, ByVal manufacturer As String, _
                                     ByVal modelCode As String, ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal param1 As String, _
                                     ByVal param1value1 As String, ByVal param1value2 As String, _
                                     ByVal param2 As String, _
                                     ByVal param2value1 As String, ByVal param2value2 As String, param3 As String, param3value1 As String, param3value2 As String) As DataTable
        Dim dtTable As DataTable
        If UseWCFService() Then
            Try

                dtTable = returnClientHyDraw32BitDataService.SearchSubSystemsForCAD(CategoryName, manufacturer, modelCode, ApplicationID, UnitType, param1, param1value1, param1value2, param2, param2value1, param2value2, param3, param3value1, param3value2)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)

                ' Returning here skips the conversion pass, so the caller gets Nothing rather than
                ' a partly converted table.
                Return Nothing
            End Try
        Else
            dtTable = oSubsystemsData.SearchSubSystemsForCAD(CategoryName, manufacturer, modelCode, ApplicationID, UnitType, param1, param1value1, param1value2, param2, param2value1, param2value2, param3, param3value1, param3value2)
        End If
        ' Rebuilt from the currently active document only when the field is Nothing; otherwise the
        ' existing units object is reused.
        If objhydarwunits Is Nothing Then
            objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
        End If
        With objhydarwunits
            Dim lunitCategory As HyDrawCAD2024_Utility.HyDrawUnits.Units = .Categories
            ' HyDrawGenData supplies the category check and the DB-to-display conversion; it is
            ' disposed in Finally on every exit path, including the Return Nothing below.
            Dim oHyDrawGenData As New HyDrawGenData
            Try
                Dim iTemp As Integer
                ' Columns are walked by index and cells are read by that same index, so renaming a
                ' column inside the loop doesn't disturb access to its cells.
                For iTemp = 0 To dtTable.Columns.Count - 1 Step 1
                    ' propName is captured before any rename, so the unit category lookup uses the
                    ' bare property name, not the decorated one.
                    Dim propName As String = dtTable.Columns(iTemp).ColumnName
                    Dim strplocal As String
                    ' Each column costs an IsNumericProperty call and, when numeric, a
                    ' GetPropertyUnitCategoryID call; in service mode both go over the channel, so
                    ' a wide table means many round trips.
                    If IsNumericProperty(propName) Then
                        Dim PropUnitCategoryID As Integer = GetPropertyUnitCategoryID(propName)
                        ' Only a positive unit category leads to conversion; 0 or below leaves the
                        ' column untouched, and IsUnitCategoryExist also skips categories that
                        ' HyDrawGenData doesn't know.
                        If PropUnitCategoryID > 0 Then
                            If oHyDrawGenData.IsUnitCategoryExist(PropUnitCategoryID) Then

                                Dim PrimaryUnits As String
                                ' Chooses the primary unit the values will be shown in; any
                                ' UnitType other than Imperial takes the metric branch.
                                If UnitType = EnumUnitType.Imperial Then    'Imperial
                                    PrimaryUnits = lunitCategory.UnitCategory(PropUnitCategoryID).PrimaryUnitImperial
                                Else            'Metric
                                    PrimaryUnits = lunitCategory.UnitCategory(PropUnitCategoryID).PrimaryUnitMetric
                                End If
                                Try
                                    ' The unit's display name is looked up by its internal name.
                                    ' If the lookup throws, the empty Catch keeps the original
                                    ' column name, but the values below are still converted.
                                    strplocal = lunitCategory.UnitCategory(PropUnitCategoryID).UnitByInternalName(PrimaryUnits).DisplayName
                                    ' A blank display name also leaves the column name unchanged.
                                    ' The brace format matches the one GetSubSystemProperties uses
                                    ' for property names.
                                    If strplocal.Trim <> String.Empty Then
                                        dtTable.Columns(iTemp).ColumnName = propName & " {" & strplocal & "}"
                                    End If
                                Catch

                                End Try
                                Dim iloop As Integer
                                For iloop = 0 To dtTable.Rows.Count - 1 Step 1
                                    ' Empty cells, including DBNull whose string form is empty,
                                    ' are skipped. Text that fails Double.TryParse is kept as it
                                    ' is, so only values such as 12.5 are converted.
                                    If dtTable.Rows(iloop).Item(iTemp).ToString <> String.Empty Then
                                        Dim val As Double
                                        Dim strval As String
                                        If Double.TryParse(dtTable.Rows(iloop).Item(iTemp).ToString, val) Then
                                            strval = dtTable.Rows(iloop).Item(iTemp).ToString
                                            ' The original string, not the parsed Double, is
                                            ' handed to GetConvertedValueFromDBUnit together with
                                            ' the target primary unit and the category ID, and the
                                            ' result replaces the cell.
                                            dtTable.Rows(iloop).Item(iTemp) = oHyDrawGenData.GetConvertedValueFromDBUnit(strval, PrimaryUnits, PropUnitCategoryID)
                                        End If
                                    End If


                                Next iloop

                            End If
                        End If

                    End If
                Next
            Catch ex As Exception
                ' Any exception in the pass, including a Nothing table from the local backend,
                ' discards the table and returns Nothing; no message is shown here.
                Return Nothing
            Finally
                oHyDrawGenData.Dispose()
                oHyDrawGenData = Nothing
            End Try
        End With
        Return dtTable
    End Function


    ''' <summary>
    ''' Maps a numeric property ID to its internal name, or String.Empty on a service failure.
    ''' GetPropertyDisplayName(Integer, ...) relies on this as its first step.
    ''' </summary>
    Public Function GetInternalName(ByVal PropertyID As Integer) As String

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetInternalName_PropertyID(PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetInternalName(PropertyID)
        End If

    End Function

    ''' <summary>
    ''' Returns the property table for the application argument, which is passed unchanged to the
    ''' backend; Nothing on a service failure.
    ''' </summary>
    Public Function GetProperties(ByVal Apllication As String) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetProperties_SubSystemsData_Apllication(Apllication)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetProperties(Apllication)
        End If
    End Function

    ''' <summary>
    ''' Applies the same display pass as SearchSubSystems to one subsystem's property table: numeric
    ''' columns with a positive unit category are renamed with the primary unit's display name, and
    ''' their parseable cells are converted from the database unit. This version has no
    ''' IsUnitCategoryExist check and no surrounding Try, so a failure in lookup or conversion, or a
    ''' Nothing table from the local backend, reaches the caller as an exception.
    ''' </summary>
    Public Function GetSubSystemPropertiesByID(ByVal subsystemId As String, ByVal UnitType As EnumUnitType) As DataTable
        Dim dtTable As DataTable

        If UseWCFService() Then
            Try
                dtTable = returnClientHyDraw32BitDataService.GetSubSystemsProperties(subsystemId)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)

                ' A service failure returns before the conversion pass, so no partly converted
                ' table is handed back.
                Return Nothing
            End Try
        Else
            dtTable = oSubsystemsData.GetSubSystemProperties(subsystemId)
        End If

        If objhydarwunits Is Nothing Then
            objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
        End If
        With objhydarwunits
            Dim lunitCategory As HyDrawCAD2024_Utility.HyDrawUnits.Units = .Categories
            Dim oHyDrawGenData As New HyDrawGenData
            Dim iTemp As Integer
            For iTemp = 0 To dtTable.Columns.Count - 1 Step 1
                Dim propName As String = dtTable.Columns(iTemp).ColumnName
                Dim strplocal As String
                If IsNumericProperty(propName) Then
                    Dim PropUnitCategoryID As Integer = GetPropertyUnitCategoryID(propName)
                    If PropUnitCategoryID > 0 Then
                        Dim PrimaryUnits As String
                        ' Here the enum member is compared, where SearchSubSystems compares the
                        ' literal 1; any other value takes the metric branch.
                        If UnitType = EnumUnitType.Imperial Then    'Imperial
                            PrimaryUnits = lunitCategory.UnitCategory(PropUnitCategoryID).PrimaryUnitImperial
                        Else            'Metric
                            PrimaryUnits = lunitCategory.UnitCategory(PropUnitCategoryID).PrimaryUnitMetric
                        End If
                        Try
                            ' A failed unit-name lookup is swallowed, which leaves the column name
                            ' bare while the values are still converted.
                            strplocal = lunitCategory.UnitCategory(PropUnitCategoryID).UnitByInternalName(PrimaryUnits).DisplayName
                            If strplocal.Trim <> String.Empty Then
                                dtTable.Columns(iTemp).ColumnName = propName & " {" & strplocal & "}"
                            End If
                        Catch

                        End Try
                        Dim iloop As Integer
                        For iloop = 0 To dtTable.Rows.Count - 1 Step 1
                            ' DBNull and empty strings are skipped, and text that doesn't parse as
                            ' a Double is left unchanged.
                            If dtTable.Rows(iloop).Item(iTemp).ToString <> String.Empty Then
                                Dim val As Double
                                Dim strval As String
                                If Double.TryParse(dtTable.Rows(iloop).Item(iTemp).ToString, val) Then
                                    strval = dtTable.Rows(iloop).Item(iTemp).ToString
                                    dtTable.Rows(iloop).Item(iTemp) = oHyDrawGenData.GetConvertedValueFromDBUnit(strval, PrimaryUnits, PropUnitCategoryID)
                                End If
                            End If


                        Next iloop

                    End If
                End If
            Next
            oHyDrawGenData.Dispose()
            oHyDrawGenData = Nothing
        End With

        Return dtTable
    End Function

    ''' <summary>
    ''' Returns the manufacturer table unchanged; Nothing on a service failure.
    ''' </summary>
    Public Function GetManufacturers() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetManufacturers_SubSystemsData

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetManufacturers
        End If
    End Function

    ''' <summary>
    ''' Display name for an internal property name in the given unit system; the backend decides how
    ''' the unit type affects the result. String.Empty on a service failure.
    ''' </summary>
    Public Function GetPropertyDisplayName(ByVal InternalName As String, ByVal unitType As HyDrawSystem.Utilities.EnumUnitType) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyDisplayName_SubSystemsData_InternalNameUnit(InternalName, unitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetPropertyDisplayName(InternalName, unitType)
        End If
    End Function


    ''' <summary>
    ''' Builds a label for a property ID. It resolves the internal name, fetches the display name,
    ''' and appends the primary unit in braces when the property has a unit category. The service
    ''' branch calls the display-name overload without a unit type, while the local branch passes
    ''' unitType. For example, display name Bore with unit mm gives Bore{mm}, with no space before
    ''' the brace, unlike the column labels in SearchSubSystems.
    ''' </summary>
    Public Function GetPropertyDisplayName(ByVal PropertyID As Integer, ByVal unitType As HyDrawSystem.Utilities.EnumUnitType) As String
        Dim InternalName As String = GetInternalName(PropertyID)
        Dim DisplayName As String
        If UseWCFService() Then
            Try
                DisplayName = returnClientHyDraw32BitDataService.GetPropertyDisplayName_SubSystemsData_InternalName(InternalName)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            DisplayName = oSubsystemsData.GetPropertyDisplayName(InternalName, unitType)
        End If
        Dim PropUnitCategoryID As Integer = GetPropertyUnitCategoryID(InternalName)
        ' Category 0 returns the bare display name. If GetPropertyUnitsByCategoryID gives Nothing
        ' or an empty string, the label ends in empty braces.
        If PropUnitCategoryID = 0 Then
            Return DisplayName
        Else
            Dim strUnit As String = GetPropertyUnitsByCategoryID(PropUnitCategoryID, unitType)
            Return DisplayName & "{" & strUnit & "}"
        End If

    End Function

    ''' <summary>
    ''' Returns the display name of the primary unit of a unit category in the chosen system. If the
    ''' category lookup gives Nothing, the function ends without a Return and yields Nothing; a unit
    ''' that can't be found by internal name yields the empty string set before the Try.
    ''' </summary>
    Public Function GetPropertyUnitsByCategoryID(ByVal CategoryID As Integer, ByVal UnitType As EnumUnitType) As String

        Dim unitInternalName As String
        If objhydarwunits Is Nothing Then
            objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
        End If

        With objhydarwunits
            Dim Category As HyDrawCAD2024_Utility.HyDrawUnits.UnitCategory = .Categories.UnitCategory(CategoryID)
            If Category Is Nothing = False Then
                ' Any UnitType other than Imperial selects the metric primary unit.
                If UnitType = EnumUnitType.Imperial Then
                    unitInternalName = Category.PrimaryUnitImperial
                Else
                    unitInternalName = Category.PrimaryUnitMetric
                End If
                Dim oHyDrawGenData As New HyDrawGenData
                Dim unitname As String = String.Empty
                Try
                    unitname = Category.UnitByInternalName(unitInternalName).DisplayName
                Catch

                End Try
                oHyDrawGenData.Dispose()

                Return unitname
            Else
            End If
        End With

    End Function

    ''' <summary>
    ''' Overload that takes the subsystem ID directly and skips the model-code lookup of
    ''' GetDrawingName(String); String.Empty on a service failure.
    ''' </summary>
    Public Function GetDrawingName(ByVal SubSystemID As Integer) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDrawingName_SubSystemID(SubSystemID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetDrawingName(SubSystemID)
        End If
    End Function

    ''' <summary>
    ''' Adds PropertyValue to the master list of the property named by internalName; the backend's
    ''' result is returned as is.
    ''' </summary>
    Public Function InsertMasterPropertyValue(ByVal internalName As String, ByVal PropertyValue As String) As Boolean
        'Master list handling
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.InsertMasterPropertyValue(internalName, PropertyValue)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.InsertMasterPropertyValue(internalName, PropertyValue)
        End If
    End Function

    ''' <summary>
    ''' Removes valueData from the master list of the property named by internalName; the backend's
    ''' result is returned unchanged.
    ''' </summary>
    Public Function DeletePropertyValueFromMaster(ByVal internalName As String, ByVal valueData As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.DeletePropertyValueFromMaster(internalName, valueData)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.DeletePropertyValueFromMaster(internalName, valueData)
        End If
    End Function
    ''' <summary>
    ''' Replaces oldPropertyValue with newPropertyValue in a property's master list; the old value
    ''' identifies the entry to change.
    ''' </summary>
    Public Function UpdateMasterPropertyValue(ByVal internalName As String, ByVal oldPropertyValue As String, ByVal newPropertyValue As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateMasterPropertyValue(internalName, oldPropertyValue, newPropertyValue)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.UpdateMasterPropertyValue(internalName, oldPropertyValue, newPropertyValue)
        End If
    End Function

    ''' <summary>
    ''' Adds a category by name. This layer doesn't check for an existing one, so any duplicate
    ''' handling belongs to the backend.
    ''' </summary>
    Public Function AddCategory(ByVal CategoryName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.AddCategory(CategoryName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.AddCategory(CategoryName)
        End If
    End Function

    ''' <summary>
    ''' Renames the category with the given ID; the String overload below finds the category by its
    ''' current name instead.
    ''' </summary>
    Public Function UpdateCategory(ByVal CategoryID As Integer, ByVal CategoryName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateCategory(CategoryID, CategoryName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.UpdateCategory(CategoryID, CategoryName)
        End If
    End Function

    ''' <summary>
    ''' Renames the category found by OldName; both overloads forward their arguments to the backend
    ''' in the order received.
    ''' </summary>
    Public Function UpdateCategory(ByVal OldName As String, ByVal NewName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateCategory(OldName, NewName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.UpdateCategory(OldName, NewName)
        End If
    End Function

    ''' <summary>
    ''' Rewrites a property's definition, keyed by InternalName: display name, data type ID, unit
    ''' category, and the three flags for hydraulic, pneumatic and electrical use.
    ''' </summary>
    Public Function UpdateProperty(ByVal InternalName As String, ByVal DisplayName As String, _
                            ByVal dataType As Integer, _
                            ByVal UnitCategoryId As Integer, _
                            ByVal UsedWithHydraulic As Boolean, ByVal UsedWithPneumatic As Boolean, ByVal UsedWithElectrical As Boolean) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateProperty(InternalName, DisplayName, dataType, UnitCategoryId, UsedWithHydraulic, UsedWithPneumatic, UsedWithElectrical)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.UpdateProperty(InternalName, DisplayName, dataType, UnitCategoryId, UsedWithHydraulic, UsedWithPneumatic, UsedWithElectrical)
        End If
    End Function

    ''' <summary>
    ''' Sets the sort key of the property named by InternalName.
    ''' </summary>
    Public Function UpdateSortKey(ByVal InternalName As String, ByVal sortKey As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateSortKey(InternalName, sortKey)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.UpdateSortKey(InternalName, sortKey)
        End If
    End Function

    ''' <summary>
    ''' Deletes a category by ID; no usage check is made at this layer.
    ''' </summary>
    Public Function DeleteCategory(ByVal CategoryID As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.DeleteCategory(CategoryID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.DeleteCategory(CategoryID)
        End If
    End Function

    ''' <summary>
    ''' Deletes a subsystem record by ID through the backend.
    ''' </summary>
    Public Function DeleteSubSystem(ByVal subsystemID As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.DeleteSubSystem(subsystemID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.DeleteSubSystem(subsystemID)
        End If
    End Function

    ''' <summary>
    ''' Deletes a subsystem and, in local mode, passes the caller's symbol folder to the local
    ''' manager's DeleteSubSystemFolder. In service mode only the plain DeleteSubSystem call is
    ''' made, and neither path argument is used.
    ''' </summary>
    Public Function DeleteSubSystemNEW(ByVal subsystemID As Integer, ByVal SymbolLibraryPath As String, ByVal SymbolLibrary As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.DeleteSubSystem(subsystemID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.DeleteSubSystemFolder(subsystemID, SymbolLibraryPath, SymbolLibrary)
        End If
    End Function

    ''' <summary>
    ''' Adds a subsystem from plain strings: drawing name, category, model code, description,
    ''' manufacturer and application. This overload converts no units; the Properties overload
    ''' further down converts values first.
    ''' </summary>
    Public Function AddSubSystem(ByVal DrawingName As String, ByVal Category As String, _
                                  ByVal ModelCode As String, ByVal Description As String, _
                                  ByVal Manufacturer As String, ByVal Application As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.AddSubSystem_DrawingName(DrawingName, Category, ModelCode, Description, Manufacturer, Application)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.AddSubSystem(DrawingName, Category, ModelCode, Description, Manufacturer, Application)
        End If

    End Function


    ''' <summary>
    ''' Looks up the ID of propertyData in the given column of a master table; GetManufacturerID is
    ''' its only caller here.
    ''' </summary>
    Private Function GetMasterPropertyID(ByVal PropertyTableName As String, ByVal columnName As String, ByVal propertyData As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetMasterPropertyID(PropertyTableName, columnName, propertyData)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetMasterPropertyID(PropertyTableName, columnName, propertyData)
        End If
    End Function

    ''' <summary>
    ''' Writes the value of a mandatory property for one subsystem; subsystemID is passed as a
    ''' string to both backends.
    ''' </summary>
    Public Function UpdateMandatoryProperty(ByVal PropertyInternalName As String, ByVal subsystemID As String, ByVal Value As String) As Boolean

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateMandatoryProperty(PropertyInternalName, subsystemID, Value)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.UpdateMandatoryProperty(PropertyInternalName, subsystemID, Value)
        End If
    End Function

    ''' <summary>
    ''' Writes an optional property value for a subsystem, keyed by the property's internal name.
    ''' </summary>
    Public Function UpdateOptionalProperty(ByVal InternalName As String, ByVal SubSystemID As String, ByVal Value As String) As Boolean

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateOptionalProperty(InternalName, SubSystemID, Value)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.UpdateOptionalProperty(InternalName, SubSystemID, Value)
        End If
    End Function
    ''' <summary>
    ''' Removes an optional property from a subsystem; no matching delete exists here for mandatory
    ''' properties.
    ''' </summary>
    Public Function DeleteOptionalProperty(ByVal InternalName As String, ByVal SubSystemID As String) As Boolean

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.DeleteOptionalProperty(InternalName, SubSystemID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.DeleteOptionalProperty(InternalName, SubSystemID)
        End If
    End Function

    ''' <summary>
    ''' Existence check keyed by display name; IsSubSysPropertyExist below checks by internal name
    ''' instead.
    ''' </summary>
    Public Function IsPropertyExist(ByVal DisplayName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsPropertyExist(DisplayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.IsPropertyExist(DisplayName)
        End If
    End Function

    Public Function IsSubSysPropertyExist(ByVal InternalName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsSubSysPropertyExist(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.IsSubSysPropertyExist(InternalName)
        End If
    End Function

    ''' <summary>
    ''' Checks whether a category name is already present in the catalogue.
    ''' </summary>
    Public Function IsCategoryExist(ByVal CategoryName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsCategoryExist(CategoryName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.IsCategoryExist(CategoryName)
        End If
    End Function

    ''' <summary>
    ''' Checks whether a model code is already present; the answer comes straight from the backend.
    ''' </summary>
    Public Function IsModelCodeExist(ByVal modelcode As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsModelCodeExist(modelcode)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.IsModelCodeExist(modelcode)
        End If

    End Function

    ''' <summary>
    ''' Asks whether a master-list value is referenced, keyed by property name and value.
    ''' </summary>
    Public Function IsMasterPropValueUsed(ByVal PropertyName As String, ByVal Value As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsMasterPropValueUsed(PropertyName, Value)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.IsMasterPropValueUsed(PropertyName, Value)
        End If

    End Function

    Public Function IsCategoryUsed(ByVal CategoryName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsCategoryUsed(CategoryName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.IsCategoryUsed(CategoryName)
        End If
    End Function

    ''' <summary>
    ''' Returns the property's unit category ID. The conversion passes here act only on a positive
    ''' ID, and GetPropertyDisplayName(Integer, ...) treats 0 as having no unit.
    ''' </summary>
    Public Function GetPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyUnitCategoryID(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oSubsystemsData.GetPropertyUnitCategoryID(InternalName)
        End If
    End Function

    ''' <summary>
    ''' Returns the data type ID of a property; GetPropertySelectionList hands it on to
    ''' IsYesNoDataType.
    ''' </summary>
    Public Function GetPropertyDataTypeID(ByVal InternalName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyDataTypeID(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetPropertyDataTypeID(InternalName)
        End If
    End Function

    ''' <summary>
    ''' Returns the backend's current data unit type as an EnumUnitType.
    ''' </summary>
    Public Function GetCurrentDataUnitType() As EnumUnitType
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetCurrentDataUnitType
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetCurrentDataUnitType
        End If
    End Function

    ''' <summary>
    ''' Sets the backend's current unit type; the service call has its own _SubSystem name but takes
    ''' the same argument.
    ''' </summary>
    Public Function SetCurrentUnit(ByVal unitType As HyDrawSystem.Utilities.EnumUnitType) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.SetCurrentUnit_SubSystem(unitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.SetCurrentUnit(unitType)
        End If

    End Function

    ''' <summary>
    ''' Checks a value in whichever master table and field the caller names; the field argument is
    ''' spelled FiledName.
    ''' </summary>
    Public Function IsMasterPropertyValueExists(ByVal TableName As String, ByVal FiledName As String, ByVal Value As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsMasterPropertyValueExists(TableName, FiledName, Value)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.IsMasterPropertyValueExists(TableName, FiledName, Value)
        End If
    End Function

    ''' <summary>
    ''' Manufacturer IDs come from the master table named Manufacturer, searching its column of the
    ''' same name for the given text.
    ''' </summary>
    Public Function GetManufacturerID(ByVal Manufacturer As String) As Integer
        Return GetMasterPropertyID("Manufacturer", "Manufacturer", Manufacturer)
    End Function

    ''' <summary>
    ''' Reverse of GetInternalName(Integer) by way of the display name: maps a display name to the
    ''' internal name that the other property methods use as their key.
    ''' </summary>
    Public Function GetInternalName(ByVal DisplayName As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetInternalName_DisplayName(DisplayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetInternalName(DisplayName)
        End If
    End Function

    ''' <summary>
    ''' Display name for an internal name with no unit type involved; String.Empty on a service
    ''' failure.
    ''' </summary>
    Public Function GetPropertyDisplayName(ByVal internalname As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyDisplayName_SubSystemsData_InternalName(internalname)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetPropertyDisplayName(internalname)
        End If
    End Function

    ''' <summary>
    ''' Returns the subsystem ID for a model code as a String, while GetDrawingName stores the same
    ''' backend result in an Integer.
    ''' </summary>
    Public Function GetSubsystemID(ByVal ModelCode As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetSubsystemID(ModelCode)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetSubsystemID(ModelCode)
        End If
    End Function

    ''' <summary>
    ''' Returns the application ID of a subsystem as a String.
    ''' </summary>
    Public Function GetApplicationID(ByVal SubsystemID As Integer) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetApplicationID_SubSystem(SubsystemID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetApplicationID(SubsystemID)
        End If

    End Function

    ''' <summary>
    ''' Reads the stored value of one custom property for a subsystem.
    ''' </summary>
    Public Function GetCustPropDataBySubSystemID(ByVal subsystemID As String, ByVal PropName As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetCustPropDataBySubSystemID(subsystemID, PropName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetCustPropDataBySubSystemID(subsystemID, PropName)
        End If
    End Function

    ''' <summary>
    ''' Returns the values recorded for a property, one per row; GetPropertySelectionList builds its
    ''' lists from the first column of this table.
    ''' </summary>
    Public Function GetModelPropertyValues(ByVal PropInternalName As String) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetModelPropertyValues(PropInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetModelPropertyValues(PropInternalName)
        End If
    End Function

    ''' <summary>
    ''' Returns the full property table with no application filter.
    ''' </summary>
    Public Function GetProperties() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetProperties

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetProperties
        End If
    End Function

    ''' <summary>
    ''' Asks whether a property is in use for an application ID; a service failure gives False.
    ''' </summary>
    Public Function IsPropertyUsed(ByVal PropInternalName As String, ByVal AppID As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsPropertyUsed(PropInternalName, AppID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.IsPropertyUsed(PropInternalName, AppID)
        End If
    End Function

    ''' <summary>
    ''' Tells whether a property is mandatory; False on a service failure, the same answer as for an
    ''' optional property.
    ''' </summary>
    Public Function IsMandatoryProperty(ByVal PropInternalName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsMandatoryProperty(PropInternalName)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oSubsystemsData.IsMandatoryProperty(PropInternalName)
        End If
    End Function

    ''' <summary>
    ''' Maps an application ID to its name; Nothing on a service failure.
    ''' </summary>
    Public Function GetApplicationName(ByVal ApplicationID As Integer) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetApplicationName(ApplicationID)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oSubsystemsData.GetApplicationName(ApplicationID)
        End If
    End Function

    ''' <summary>
    ''' Fills tempTable with optional properties through the backend; ByRef lets the backend replace
    ''' the table. Errors are only shown, and the table stays as the backend left it.
    ''' </summary>
    Private Sub PopulateOptionalProperties(ByRef tempTable As DataTable)
        If UseWCFService() Then
            Try
                returnClientHyDraw32BitDataService.PopulateOptionalProperties(tempTable)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End Try
        Else
            oSubsystemsData.PopulateOptionalProperties(tempTable)
        End If
    End Sub

    ''' <summary>
    ''' Filters DataToFilter by one property name and two values through the backend; a failure is
    ''' shown and the table is left as it was.
    ''' </summary>
    Private Sub FilterDataByPropertyValue(ByRef DataToFilter As DataTable, ByVal param1 As String, ByVal param1value1 As String, ByVal param1value2 As String)
        If UseWCFService() Then
            Try
                returnClientHyDraw32BitDataService.FilterDataByPropertyValue(DataToFilter, param1, param1value1, param1value2)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End Try
        Else
            oSubsystemsData.FilterDataByPropertyValue(DataToFilter, param1, param1value1, param1value2)
        End If
    End Sub

    ''' <summary>
    ''' Returns a subsystem's full property set for a model code and converts StockLength values for
    ''' display. In service mode SubsystemTypeProp must hold at least one property: it is copied
    ''' into an array for the service, and an empty set returns Nothing. Afterwards every
    ''' StockLength property with a positive, known unit category gets its primary unit appended to
    ''' its name and its value converted from the database unit.
    ''' </summary>
    Public Function GetSubSystemProperties(ByVal CompleteModelcode As String, _
                                           ByVal unitType As HyDrawSystem.Utilities.EnumUnitType, _
                                     Optional ByRef SubsystemTypeProp As Properties = Nothing) As Properties

        Dim SubsystemCompleteProp As New Properties
        If UseWCFService() Then
            Try
                ' A Nothing SubsystemTypeProp throws here, and the Catch turns that into a message
                ' and a Nothing result.
                If SubsystemTypeProp.PropertyCount > 0 Then
                    ' The upper bound PropertyCount - 1 gives exactly one slot per property; the
                    ' Int16 index limits the copy to 32,767 entries.
                    Dim arrPropSpecs(SubsystemTypeProp.PropertyCount - 1) As HyDrawSystem.PropertySpec
                    Dim index As Int16
                    For index = 0 To SubsystemTypeProp.PropertyCount - 1
                        arrPropSpecs(index) = SubsystemTypeProp(index)
                    Next
                    SubsystemCompleteProp = New HyDrawSystem.Properties
                    ' The service takes and returns plain arrays, so its result is rebuilt into a
                    ' Properties set in the order returned.
                    Dim results As HyDrawSystem.PropertySpec() = returnClientHyDraw32BitDataService.GetSubSystemProperties(CompleteModelcode, unitType, arrPropSpecs)
                    Dim result As HyDrawSystem.PropertySpec
                    For Each result In results
                        SubsystemCompleteProp.AddProperty(result)
                    Next
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            SubsystemCompleteProp = New HyDrawSystem.Properties
            ' The local manager takes the Properties set directly and returns the combined set
            ' itself.
            SubsystemCompleteProp = oSubsystemsData.GetSubSystemProperties(CompleteModelcode, unitType, SubsystemTypeProp)
        End If
        If objhydarwunits Is Nothing Then
            objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
        End If
        With objhydarwunits
            Dim lunitCategory As HyDrawCAD2024_Utility.HyDrawUnits.Units = .Categories
            Dim strPrimaryUnit As String = String.Empty
            Dim strSecUnit As String = String.Empty
            Dim primUnitname As String = String.Empty
            Dim secUnitname As String = String.Empty
            Dim oHydrawGendata As New HyDrawGenData
            For Each property1 As HyDrawSystem.PropertySpec In SubsystemCompleteProp
                ' Only StockLength properties are converted. Every other data type, and a
                ' StockLength property without a positive, known unit category, keeps its value.
                If property1.Datatype = HyDrawSystem.PropertySpec.EnumDataType.StockLength Then

                    If property1.UnitCategory > 0 Then
                        If oHydrawGendata.IsUnitCategoryExist(property1.UnitCategory) Then
                            If unitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                                strPrimaryUnit = lunitCategory.UnitCategory(property1.UnitCategory).PrimaryUnitImperial
                                strSecUnit = lunitCategory.UnitCategory(property1.UnitCategory).AlternateUnitImperial
                            Else
                                strPrimaryUnit = lunitCategory.UnitCategory(property1.UnitCategory).PrimaryUnitMetric
                                strSecUnit = lunitCategory.UnitCategory(property1.UnitCategory).AlternateUnitMetric
                            End If
                            primUnitname = String.Empty
                            Try

                                ' primUnitname is assigned before the alternate lookup, so a
                                ' missing alternate unit doesn't stop the primary name from being
                                ' used.
                                primUnitname = lunitCategory.UnitCategory(property1.UnitCategory).UnitByInternalName(strPrimaryUnit).DisplayName

                                secUnitname = lunitCategory.UnitCategory(property1.UnitCategory).UnitByInternalName(strSecUnit).DisplayName
                            Catch ex As Exception

                            End Try
                            If primUnitname.Trim <> String.Empty Then
                                ' For example, a name Length whose primary unit displays as in
                                ' becomes Length {in}, the same brace format as the column labels
                                ' in SearchSubSystems.
                                property1.Name = property1.Name & " {" & primUnitname & "}"
                            End If


                            ' The category's own ID is handed to the converter along with the
                            ' primary unit, the same way ChangePropValueToDataBaseUnit does it.
                            Dim UnitCItemIndex1 As Integer = lunitCategory.UnitCategory(property1.UnitCategory).ID
                            property1.Value = oHydrawGendata.GetConvertedValueFromDBUnit(property1.Value, strPrimaryUnit, UnitCItemIndex1)
                        Else
                            property1.Value = property1.Value
                        End If
                    Else
                        property1.Value = property1.Value
                    End If
                Else
                    property1.Value = property1.Value
                End If
            Next
            oHydrawGendata.Dispose()
            oHydrawGendata = Nothing
        End With
        Return SubsystemCompleteProp

    End Function

    ''' <summary>
    ''' Builds the two type properties sent to the service. Application is read-only and takes its
    ''' choices from HyDrawGenData's application list; Category is marked to take its value from a
    ''' master list. Each starts with InitalValue equal to Value.
    ''' </summary>
    Private Function PopulateTypeProps(ByVal Application As String, ByVal Category As String) As Properties
        Dim oHyDrawProp As New Properties
        Dim prop2 As New PropertySpec
        With prop2
            .InternalName = "Application"
            .Name = oResManager.GetString("Application")
            .Value = Application
            .InitalValue = .Value
            .IsReadonly = True
            Dim oHyDrawGenData As New HyDrawGenData
            .SelectionList = oHyDrawGenData.GetApplicationList
            oHyDrawProp.AddProperty(prop2)
        End With
        prop2 = Nothing

        prop2 = New PropertySpec
        With prop2
            .InternalName = "Category"
            .Name = oResManager.GetString("Category")
            .Value = Category
            .InitalValue = .Value
            .ValueFromMasterList = True
            oHyDrawProp.AddProperty(prop2)
        End With
        prop2 = Nothing

        Return oHyDrawProp
    End Function

    ''' <summary>
    ''' Works like GetSubSystemProperties but is keyed by application instead of model code. In
    ''' service mode the caller's SubsystemTypeProp is replaced, through ByRef, by a fresh pair from
    ''' PopulateTypeProps with an empty category before it is sent; in local mode the caller's set
    ''' goes to the manager as it is. The result gets the same StockLength unit labelling and
    ''' conversion.
    ''' </summary>
    Public Function GetHyDrawSubSystemProperties(ByVal Application As String, ByRef SubsystemTypeProp As Properties, ByVal unitType As HyDrawSystem.Utilities.EnumUnitType) As Properties
        Dim SubsystemCompleteProp As New Properties
        If UseWCFService() Then
            Try
                ' Because the parameter is ByRef, the caller sees this new type-property set after
                ' the call returns.
                SubsystemTypeProp = PopulateTypeProps(Application, String.Empty)
                If SubsystemTypeProp.PropertyCount > 0 Then
                    Dim arrPropSpecs(SubsystemTypeProp.PropertyCount - 1) As HyDrawSystem.PropertySpec
                    Dim index As Int16
                    For index = 0 To SubsystemTypeProp.PropertyCount - 1
                        arrPropSpecs(index) = SubsystemTypeProp(index)
                    Next
                    SubsystemCompleteProp = New HyDrawSystem.Properties
                    ' Sent as an array; the returned PropertySpec array is rebuilt into a
                    ' Properties set.
                    Dim results As HyDrawSystem.PropertySpec() = returnClientHyDraw32BitDataService.GetHyDrawSubSystemProperties(Application, arrPropSpecs, unitType)
                    Dim result As HyDrawSystem.PropertySpec
                    For Each result In results
                        SubsystemCompleteProp.AddProperty(result)
                    Next
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            SubsystemCompleteProp = New HyDrawSystem.Properties
            SubsystemCompleteProp = oSubsystemsData.GetHyDrawSubSystemProperties(Application, SubsystemTypeProp, unitType)
        End If
        If objhydarwunits Is Nothing Then
            objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
        End If
        With objhydarwunits
            Dim lunitCategory As HyDrawCAD2024_Utility.HyDrawUnits.Units = .Categories
            Dim strPrimaryUnit As String = String.Empty
            Dim strSecUnit As String = String.Empty
            Dim primUnitname As String = String.Empty
            Dim secUnitname As String = String.Empty
            Dim oHydrawGendata As New HyDrawGenData
            For Each property1 As HyDrawSystem.PropertySpec In SubsystemCompleteProp
                ' Same rule as GetSubSystemProperties: only StockLength values with a positive,
                ' known unit category are relabelled and converted.
                If property1.Datatype = HyDrawSystem.PropertySpec.EnumDataType.StockLength Then

                    If property1.UnitCategory > 0 Then
                        If oHydrawGendata.IsUnitCategoryExist(property1.UnitCategory) Then
                            If unitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                                strPrimaryUnit = lunitCategory.UnitCategory(property1.UnitCategory).PrimaryUnitImperial
                                strSecUnit = lunitCategory.UnitCategory(property1.UnitCategory).AlternateUnitImperial
                            Else
                                strPrimaryUnit = lunitCategory.UnitCategory(property1.UnitCategory).PrimaryUnitMetric
                                strSecUnit = lunitCategory.UnitCategory(property1.UnitCategory).AlternateUnitMetric
                            End If
                            Try

                                primUnitname = lunitCategory.UnitCategory(property1.UnitCategory).UnitByInternalName(strPrimaryUnit).DisplayName

                                secUnitname = lunitCategory.UnitCategory(property1.UnitCategory).UnitByInternalName(strSecUnit).DisplayName
                            Catch ex As Exception

                            End Try
                            If primUnitname.Trim <> String.Empty Then
                                property1.Name = property1.Name & " {" & primUnitname & "}"
                            End If


                            Dim UnitCItemIndex1 As Integer = lunitCategory.UnitCategory(property1.UnitCategory).ID
                            ' Converted from the database unit into the primary unit of the chosen
                            ' system, using the category's own ID.
                            property1.Value = oHydrawGendata.GetConvertedValueFromDBUnit(property1.Value, strPrimaryUnit, UnitCItemIndex1)
                        Else
                            property1.Value = property1.Value
                        End If
                    Else
                        property1.Value = property1.Value
                    End If
                Else
                    property1.Value = property1.Value
                End If
            Next
            oHydrawGendata.Dispose()
            oHydrawGendata = Nothing
        End With
        Return SubsystemCompleteProp
    End Function

    ''' <summary>
    ''' Tells whether a property holds a numeric value; the table conversions use it to pick
    ''' columns. If the service call throws, the message is shown and the function ends without a
    ''' Return, which yields False.
    ''' </summary>
    Public Function IsNumericProperty(ByVal InternalName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsNumericProperty_SubSystem(InternalName)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)

            End Try
        Else
            Return oSubsystemsData.IsNumericProperty(InternalName)
        End If
    End Function

    ''' <summary>
    ''' Numeric check by data type ID; in local mode the ID is handed to the manager's
    ''' IsNumericProperty. A service failure falls through to False.
    ''' </summary>
    Public Function IsNumericDataType(ByVal PropertyDataTypeID As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsNumericDataType_SubSystem(PropertyDataTypeID)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)

            End Try
        Else
            Return oSubsystemsData.IsNumericProperty(PropertyDataTypeID)
        End If
    End Function

    ''' <summary>
    ''' Yes/No check by data type ID; GetPropertySelectionList uses it to offer a localized Yes and
    ''' No in place of stored values. A service failure yields False.
    ''' </summary>
    Public Function IsYesNoDataType(ByVal PropertyDataTypeID As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsYesNoDataType_SubSystem(PropertyDataTypeID)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)

            End Try
        Else
            Return oSubsystemsData.IsYesNoProperty(PropertyDataTypeID)
        End If
    End Function

    ''' <summary>
    ''' Updates a subsystem from a property set. Values go to the backend as given, together with
    ''' UnitType; this method converts nothing itself, unlike AddSubSystem. In service mode the set
    ''' is flattened to an array, an empty set returns False, and a failure shows a message and
    ''' yields False.
    ''' </summary>
    Public Function UpdatesubSystem(ByVal subsystemData As Properties, ByVal IDModelCode As Integer, ByVal Category As String, ByVal UnitType As EnumUnitType) As Boolean
        If UseWCFService() Then
            Try
                Dim count As Int32 = subsystemData.PropertyCount

                If count > 0 Then
                    Dim propArray(count - 1) As PropertySpec
                    Dim index As Int16
                    For index = 0 To count - 1
                        propArray(index) = subsystemData.Item(index)
                    Next
                    Return returnClientHyDraw32BitDataService.UpdatesubSystem(propArray, IDModelCode, Category, UnitType)
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)

            End Try
        Else
            Return oSubsystemsData.UpdatesubSystem(subsystemData, IDModelCode, Category, UnitType)
        End If
    End Function

    ''' <summary>
    ''' Adds a subsystem from a property set after ChangePropValueToDataBaseUnit converts
    ''' StockLength values from the caller's units into database units. The converted copy, not the
    ''' caller's set, is sent. In service mode an empty set returns False, and a failure shows a
    ''' message and yields False.
    ''' </summary>
    Public Function AddSubSystem(ByVal subsystemData As Properties, ByVal DrawingName As String, ByVal Application As String, ByVal Category As String, ByVal UnitType As EnumUnitType) As Boolean
        ' The caller's set is left unchanged because the conversion works on a copy.
        Dim prop As HyDrawSystem.Properties = ChangePropValueToDataBaseUnit(subsystemData, UnitType)
        If UseWCFService() Then
            Try
                Dim count As Int32 = prop.PropertyCount

                If count > 0 Then
                    Dim propArray(count - 1) As PropertySpec
                    Dim index As Int16
                    For index = 0 To count - 1
                        propArray(index) = prop.Item(index)
                    Next
                    Return returnClientHyDraw32BitDataService.AddSubSystem_subsystemData(propArray, DrawingName, Application, Category, UnitType)
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)

            End Try
        Else
            Return oSubsystemsData.AddSubSystem(prop, DrawingName, Application, Category, UnitType)
        End If
    End Function

    ''' <summary>
    ''' Builds the choices for a property: a localized Yes and No pair for Yes/No types, otherwise
    ''' values from GetModelPropertyValues. For properties without a master list, only the last five
    ''' rows are kept when there are more than five; Manufacturer and Category keep every row.
    ''' Returns Nothing when the table is missing or empty.
    ''' </summary>
    Public Function GetPropertySelectionList(ByVal PropInternalName As String) As String()
        If IsYesNoDataType(GetPropertyDataTypeID(PropInternalName)) Then
            Dim str(1) As String
            str(0) = oResManager.GetString("Yes")
            str(1) = oResManager.GetString("No")
            Return str

        End If
        Dim DTable As DataTable = GetModelPropertyValues(PropInternalName)
        If DTable IsNot Nothing Then
            Dim iTemp As Integer = 0
            Dim intRows As Integer = DTable.Rows.Count
            ' For example, 8 rows for a property without a master list set iTemp to 3, so rows 3
            ' to 7 are copied. With 5 rows or fewer, or for a master-list property, iTemp stays 0
            ' and every row is copied.
            If intRows > 5 Then
                If IsPRopertyHasMasterList(PropInternalName) = False Then iTemp = intRows - 5
            End If

            If DTable.Rows.Count > 0 Then

                ' The upper bound intRows - (iTemp + 1) gives exactly intRows - iTemp slots: with
                ' 8 rows and iTemp 3 the bound is 4, which makes five elements for the five rows
                ' kept.
                Dim str(intRows - (iTemp + 1)) As String
                Dim i As Integer = 0
                Dim iloop As Integer
                For iloop = iTemp To intRows - 1 Step 1
                    ' Only the first column of each row is read.
                    str(i) = DTable.Rows(iloop).Item(0)
                    i = i + 1
                Next iloop
                Return str
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Only Manufacturer and Category count as master-list properties here, matched on the exact
    ''' internal name. The return type is undeclared, and the caller compares the result to False.
    ''' </summary>
    Private Function IsPRopertyHasMasterList(ByVal PropInternalName As String)
        If PropInternalName = "Manufacturer" Then Return True
        If PropInternalName = "Category" Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Checks that ModelCode, Description and Manufacturer have values and, if any are missing,
    ''' builds a readable list of them in MissingDataNames. Two strings are kept: MissingDataNames
    ''' joins items with commas, while tempString joins the last item with the localized And, and
    ''' tempString is what the caller finally receives. Returns True only when nothing is missing.
    ''' All three keys must exist in oCompData.
    ''' </summary>
    Public Function ValidateForRequiredData(ByVal oCompData As HyDrawSystem.Properties, ByRef MissingDataNames As String) As Boolean
        MissingDataNames = String.Empty
        Dim tempString As String = String.Empty

        If oCompData.Item("ModelCode").Value = String.Empty Then
            MissingDataNames = oResManager.GetString("ModelCode").ToLowerInvariant
            tempString = MissingDataNames
        End If

        If oCompData.Item("Description").Value = String.Empty Then
            If MissingDataNames = String.Empty Then
                MissingDataNames = oResManager.GetString("Description").ToLowerInvariant
                tempString = MissingDataNames
            Else
                ' Trace with all three missing: after ModelCode both strings hold the model code
                ' label; here tempString becomes model code and description, while
                ' MissingDataNames becomes model code, description.
                tempString = MissingDataNames & " " & oResManager.GetString("And").ToLowerInvariant & " " & oResManager.GetString("Description").ToLowerInvariant
                MissingDataNames = MissingDataNames & ", " & oResManager.GetString("Description").ToLowerInvariant
            End If
        End If

        If oCompData.Item("Manufacturer").Value = String.Empty Then
            If MissingDataNames = String.Empty Then
                MissingDataNames = oResManager.GetString("Manufacturer").ToLowerInvariant
                tempString = MissingDataNames
            Else
                ' Continuing that trace, tempString becomes model code, description and
                ' manufacturer, built from the comma list plus And and the last label.
                tempString = MissingDataNames & " " & oResManager.GetString("And").ToLowerInvariant & " " & oResManager.GetString("Manufacturer").ToLowerInvariant
                MissingDataNames = MissingDataNames & ", " & oResManager.GetString("Manufacturer").ToLowerInvariant
            End If
        End If

        ' The And-joined form replaces the comma list before the result is decided; with a single
        ' missing item the two forms are equal.
        MissingDataNames = tempString

        If MissingDataNames = String.Empty Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Copies each property into a new PropertySpec, carrying over only name, internal name, sort
    ''' key, value, visibility, data type, the display and design flags, and unit category. It then
    ''' converts StockLength values with a positive, known unit category from the caller's primary
    ''' unit into the database unit. It is the write-side counterpart of the
    ''' GetConvertedValueFromDBUnit passes in the read methods; other fields of the original
    ''' PropertySpec are not copied.
    ''' </summary>
    Private Function ChangePropValueToDataBaseUnit(ByVal oProp As Properties, ByVal UnitType As EnumUnitType) As Properties
        Dim PrimaryUnits As String
        If objhydarwunits Is Nothing Then
            objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
        End If
        With objhydarwunits
            Dim lunitCategory As HyDrawCAD2024_Utility.HyDrawUnits.Units = .Categories
            Dim PropUnitCategoryID As Integer
            Dim oHyDrawGenData As New HyDrawGenData
            Dim oHyDrawProp As New Properties

            For Each Proper As PropertySpec In oProp


                Dim propSpec As New HyDrawSystem.PropertySpec

                With propSpec
                    .InternalName = Proper.InternalName
                    .Name = Proper.Name
                    .SortKey = Proper.SortKey
                    .Value = Proper.Value
                    .Visible = Proper.Visible
                    .Datatype = Proper.Datatype
                    .Displayable = Proper.Displayable
                    .DesignProperty = Proper.DesignProperty
                    .UnitCategory = Proper.UnitCategory
                End With

                oHyDrawProp.AddProperty(propSpec)
            Next
            ' The conversion loop runs over the copies, so the caller's property objects keep
            ' their display-unit values.
            For Each prop1 As HyDrawSystem.PropertySpec In oHyDrawProp
                If prop1.Datatype = HyDrawSystem.PropertySpec.EnumDataType.StockLength Then
                    If prop1.UnitCategory > 0 Then
                        If oHyDrawGenData.IsUnitCategoryExist(prop1.UnitCategory) Then
                            ' Any UnitType other than Imperial converts from the metric primary unit.
                            If UnitType = EnumUnitType.Imperial Then
                                PrimaryUnits = lunitCategory.UnitCategory(prop1.UnitCategory).PrimaryUnitImperial

                            Else
                                PrimaryUnits = lunitCategory.UnitCategory(prop1.UnitCategory).PrimaryUnitMetric

                            End If
                            PropUnitCategoryID = lunitCategory.UnitCategory(prop1.UnitCategory).ID
                            ' GetConvertedValueToDBUnit receives the value in the primary unit of
                            ' the chosen system along with the category's ID, and its result
                            ' replaces the copy's value.
                            prop1.Value = oHyDrawGenData.GetConvertedValueToDBUnit(prop1.Value, PrimaryUnits, PropUnitCategoryID)
                        Else
                            prop1.Value = prop1.Value
                        End If
                    Else
                        prop1.Value = prop1.Value
                    End If
                Else
                    prop1.Value = prop1.Value
                End If
            Next
            oHyDrawGenData.Dispose()
            oHyDrawGenData = Nothing

            Return oHyDrawProp
        End With
    End Function
    ''' <summary>
    ''' Returns the unit text for a property in the given unit system straight from the backend;
    ''' String.Empty on a service failure.
    ''' </summary>
    Public Function GetPropertyUnits(ByVal InternalName As String, ByVal UnitType As EnumUnitType) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyUnits_SubSystem(InternalName, UnitType)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oSubsystemsData.GetPropertyUnits(InternalName, UnitType)
        End If
    End Function
End Class
