Partial Public Class ComponentData
    Implements IDisposable
    ''' <summary>
    ''' Starts as a fixed caption, but the constructor replaces it with the localized text before
    ''' any message box can use it.
    ''' </summary>
    Private msgCaption As String = "HyDraw Component Data"
    ''' <summary>
    ''' Local data manager, created only in the constructor's non-service branch; every method's
    ''' local-data branch calls through it.
    ''' </summary>
    Private oDataComponent As HyDrawDataManagerForApp.ComponentData
    ''' <summary>
    ''' Declared as Object, so Open, Close, Abort, State, OpenConnection_ComponentData and all query
    ''' methods are resolved at run time by late binding, with no compile-time signature checks.
    ''' </summary>
    Private clientHyDraw32BitDataService As Object
    Private oResManager As VestLocalization.ResManager
    Private oShowMessage As Boolean = False
    Private oHyDrawData As HyDrawGenData
    Private oUnitCategory As DataTable
    Private oUnitsDetails As DataTable
    ''' <summary>
    ''' Supplies DataPath, which opens component data in either mode, and is handed to the local
    ''' manager; methods re-create it if it is Nothing.
    ''' </summary>
    Private objUtility As HyDrawCAD2024_Utility.CUtility = Nothing
    ''' <summary>
    ''' Unit helper built on the document active at construction; GetModelData's local branch passes
    ''' it when converting values to current units.
    ''' </summary>
    Private objhydarwunits As HyDrawCAD2024_Utility.HyDrawUnits = Nothing
    ''' <summary>
    ''' Reads the flag from the local manager, which only the constructor's local-data branch
    ''' creates.
    ''' </summary>
    Public Function ErrorInConnection() As Boolean
        Return oDataComponent.ErrorInDataConnection
    End Function
#Region "New and Dispose"
    ''' <summary>
    ''' Loads the resource manager first so the caption and every connection error below are
    ''' localized. It then picks the service or the local manager by MDataInterface.UseWCFService.
    ''' </summary>
    Public Sub New()
        oResManager = New VestLocalization.ResManager
        msgCaption = oResManager.GetString("HyDrawComponentData")

        objUtility = New HyDrawCAD2024_Utility.CUtility
        With objUtility
            ' Captures MdiActiveDocument now, so later unit conversions work against this document
            ' even if the user switches drawings.
            objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, False)
            If MDataInterface.UseWCFService Then

                Try

                    ' The channel must be open before OpenConnection_ComponentData is sent, which
                    ' tells the service which data path to serve.
                    clientHyDraw32BitDataService.Open()
                    clientHyDraw32BitDataService.OpenConnection_ComponentData(.DataPath.ToString)
                Catch ex As Exception
                    ' Protocol and endpoint-not-found failures mean the service cannot be reached,
                    ' so the user is told to restart it; other errors show their own text. Neither
                    ' is rethrown, so construction still completes.
                    If ex.GetType.Name = "ProtocolException" Or ex.GetType.Name = "EndpointNotFoundException" Then
                        MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
                    Else
                        MsgBox(oResManager.GetString("ErrorComponentData") & ex.Message)
                    End If
                End Try
            Else
                ' In local mode, builds the manager directly on the utility's data path instead of
                ' opening a service channel.
                oDataComponent = New HyDrawDataManagerForApp.ComponentData(.DataPath.ToString, objUtility, 0)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns a client ready for calls, acting on the channel state. Opened is returned as is.
    ''' Created is opened, connected to the data path and returned. Faulted is aborted and Closed is
    ''' cleared. Those two, any other state and a Nothing field all fall through to the rebuild
    ''' below.
    ''' </summary>
    Public Function returnClientHyDraw32BitDataService() As Object
        Try
            If Not clientHyDraw32BitDataService Is Nothing Then
                If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                    Return clientHyDraw32BitDataService

                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Then
                    clientHyDraw32BitDataService.Open()
                    ' The utility may be Nothing here, so it is re-created before DataPath is
                    ' read.
                    If objUtility Is Nothing Then objUtility = New HyDrawCAD2024_Utility.CUtility
                    With objUtility
                        clientHyDraw32BitDataService.OpenConnection_ComponentData(.DataPath.ToString)
                    End With
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Faulted Then
                    ' Abort, not Close, because closing a faulted WCF channel throws instead of
                    ' releasing it.
                    clientHyDraw32BitDataService.Abort()
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Closed Then
                    clientHyDraw32BitDataService = Nothing
                End If
            End If
        Catch ex As Exception
            ' A failure while checking or reopening is only reported; execution continues to the
            ' rebuild attempt.
            MsgBox(oResManager.GetString("Error") & ex.Message)
        End Try
        ' Every path that did not return above ends here: the field is cleared and an
        ' open-and-connect is tried with the same error split as the constructor.
        clientHyDraw32BitDataService = Nothing
        Try
            clientHyDraw32BitDataService.Open()
            If objUtility Is Nothing Then objUtility = New HyDrawCAD2024_Utility.CUtility
            With objUtility
                clientHyDraw32BitDataService.OpenConnection_ComponentData(.DataPath.ToString)
            End With
        Catch ex As Exception
            If ex.GetType.Name = "ProtocolException" Or ex.GetType.Name = "EndpointNotFoundException" Then
                MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
            Else
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End If
        End Try
        ' The field is returned whatever state the attempt left it in. Each caller invokes the
        ' service inside its own Try, so a failure there becomes a message box and a Nothing
        ' result.
        Return clientHyDraw32BitDataService
    End Function
    ' Dispose method does this task is to de allocate all resources used by the 
    ' object. Its purpose is determinisitic unlike Finalize method. 
    ' Dispose must be called by the enduser to free the resources at the needed
    ' time. When the object is disposed, the class must suprress the Finalize 
    ' method as there is no need of it.  
    Private disposed As Boolean = False

    ''' <summary>
    ''' Tears down the service connection once, guarded by the disposed flag, then releases the
    ''' local manager.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposed = False Then
            'if disposing equls true, the method has been called directly or indirectly 
            'by a user's code. Managed and unmanaged resources can be disposed. 
            If disposing Then
                ' Dispose managed resources. 
                If MDataInterface.UseWCFService() Then
                    If Not clientHyDraw32BitDataService Is Nothing Then
                        Try
                            ' The service-side component data connection is closed before the
                            ' channel. Its errors are swallowed so the Finally still closes the
                            ' channel.
                            clientHyDraw32BitDataService.CloseConnection_ComponentData()
                        Catch ex As Exception
                        Finally
                            ' Close is called only in Created or Opened; a faulted or
                            ' already-closed channel is skipped.
                            If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created _
                                Or clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                                clientHyDraw32BitDataService.Close()

                            End If
                        End Try
                    End If
                End If
                ' Cleared in both modes so no later call reuses the client.
                clientHyDraw32BitDataService = Nothing
                ' Note disposing has been done. 
                disposed = True
            End If
        End If
        ' Runs outside the disposing check, so it also runs when disposing is False. Clearing the
        ' field makes a repeated Dispose skip it.
        If Not oDataComponent Is Nothing Then
            oDataComponent.Dispose()
            oDataComponent = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Public entry point for callers; it releases everything through Dispose(True).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
#Region "Acessory Data"
    ''' <summary>
    ''' The local manager takes the criteria and condition arrays whole. The service takes them as
    ''' separate positional arguments, so the service branch unpacks them first.
    ''' </summary>
    Public Function GetAcessoryList(ByVal ApplicationID As Integer, ByVal compTypeId As Integer,
                                 ByVal modelCode As String, ByVal manufacurer As String,
                                 ByVal ModelsWithSymbols As Boolean, ByVal SearchCriteria() As String, _
                                 ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal SearchCondition() As String) As DataTable

        If MDataInterface.UseWCFService Then

            Try

                ' Needs at least 15 criteria and 3 conditions, or the indexing throws and the
                ' Catch returns Nothing. The value/operator order differs by field: index 2 is
                ' field 2's operator and index 3 its value, while index 4 is field 3's value and
                ' index 5 its operator.
                Dim Fld1Value As String = SearchCriteria(0)
                Dim Fld1Operator As String = SearchCriteria(1)
                Dim Fld2Operator As String = SearchCriteria(2)
                Dim Fld2Value As String = SearchCriteria(3)
                Dim Fld3Value As String = SearchCriteria(4)
                Dim Fld3Operator As String = SearchCriteria(5)
                Dim Fld4Value As String = SearchCriteria(6)
                Dim Fld4Operator As String = SearchCriteria(7)
                Dim Fld5Value As String = SearchCriteria(8)
                Dim Fld5Operator As String = SearchCriteria(9)
                Dim Fld6Value As String = SearchCriteria(10)
                Dim Fld6Operator As String = SearchCriteria(11)
                Dim Fld7Value As String = SearchCriteria(12)
                Dim Fld7Operator As String = SearchCriteria(13)
                Dim Fld8Value As String = SearchCriteria(14)
                Dim Cond1 As String = SearchCondition(0)
                Dim Cond2 As String = SearchCondition(1)
                Dim Cond3 As String = SearchCondition(2)
                ' The unpacked values must match the service's parameter order exactly, since the
                ' late-bound call matches arguments by position.
                Return returnClientHyDraw32BitDataService().GetAcessoryList(ApplicationID, compTypeId, _
                                                                                    modelCode, manufacurer, _
                                                                                    ModelsWithSymbols, Fld1Value, _
                                                                                    Fld1Operator, Fld2Operator, _
                                                                                    Fld2Value, Fld3Value, Fld3Operator, _
                                                                                    Fld4Value, Fld4Operator, _
                                                                                    Fld5Value, _
                                                                                    UnitType, Cond1, Cond2, Cond3)
            Catch ex As Exception
                ' Errors are shown to the user and Nothing is returned, so callers must check for
                ' Nothing rather than catch.
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetAcessoryList(ApplicationID, compTypeId, modelCode, manufacurer, _
                                                  SearchCriteria, UnitType, SearchCondition)
        End If
    End Function
#End Region
#Region "Model Data"
    ''' <summary>
    ''' IsSubsystem only reaches the local manager; the service call has no such argument.
    ''' </summary>
    Public Function GetModelList(ByVal ApplicationID As Integer, ByVal compTypeId As Integer, _
                                      ByVal manufacturer As String, ByVal modelCode As String, _
                                      ByVal ModelsWithSymbols As Boolean, IsSubsystem As Boolean) As DataTable

        If MDataInterface.UseWCFService Then

            Try
                Return returnClientHyDraw32BitDataService().GetModelList(ApplicationID, compTypeId, _
                                                                  manufacturer, modelCode, _
                                                                  ModelsWithSymbols)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            ' The local call adds IsSubsystem and two empty trailing strings that the service
            ' branch does not send.
            Return oDataComponent.GetModelList(ApplicationID, compTypeId, _
                                                 manufacturer, _
                                                 modelCode, _
                                                 ModelsWithSymbols, IsSubsystem, "", "")
        End If

    End Function
    ''' <summary>
    ''' compTypeId arrives as text: the service gets it unchanged, but the local branch converts it
    ''' with CInt, so "12" becomes 12. Non-numeric text throws outside any Try and reaches the
    ''' caller.
    ''' </summary>
    Public Function GetComponentData(ByVal ApplicationID As Integer, ByVal compTypeId As String, _
                                      ByVal manufacturer As String, ByVal modelCode As String, _
                                      ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As DataTable

        If MDataInterface.UseWCFService Then

            Try
                Return returnClientHyDraw32BitDataService().GetComponentData(ApplicationID, compTypeId, _
                                                                     manufacturer, modelCode, _
                                                                     UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentData(ApplicationID, CInt(compTypeId), _
                                                 manufacturer, _
                                                 modelCode, _
                                                 UnitType, True)
        End If
    End Function
    ''' <summary>
    ''' IsAccessory only affects the local branch. Only that branch converts values to current
    ''' units; the service result is returned as received.
    ''' </summary>
    Public Function GetModelData(ByVal compTypeId As Integer, _
                                      ByVal modelCode As String, _
                                      ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType,
                                        Optional IsAccessory As Boolean = False) As DataTable

        If MDataInterface.UseWCFService Then

            Try
                Return returnClientHyDraw32BitDataService().GetModelData(compTypeId, _
                                                                     modelCode, _
                                                                     UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Dim db As DataTable = oDataComponent.GetModelDataForApp(compTypeId, _
                                                 modelCode, _
                                                 UnitType, IsAccessory)

            ' The return value is not used, so any unit conversion must be written into db itself
            ' before it is returned.
            MDataInterface.ChangeTableValuesToCurrentUnit(db, UnitType, objhydarwunits)
            Return db
        End If

    End Function
#End Region
#Region "ComponentType"

    ''' <summary>
    ''' IssubSystem is passed only to the local manager; the service call receives just the
    ''' application ID.
    ''' </summary>
    Public Function GetComponentTypesWithSymbol(ByVal applicationID As Integer, IssubSystem As Boolean) As DataTable
        If MDataInterface.UseWCFService Then

            Try

                Return returnClientHyDraw32BitDataService().GetComponentTypesWithSymbol(applicationID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetComponentTypesWithSymbol(applicationID, IssubSystem)
        End If

    End Function
    ''' <summary>
    ''' In service mode this makes the same call as GetComponentTypesWithSymbol. In local mode it
    ''' calls GetComponentType with an empty final argument.
    ''' </summary>
    Public Function GetComponentTypes(ByVal applicationID As Integer, IsSubSystem As Boolean) As DataTable
        If MDataInterface.UseWCFService Then

            Try

                Return returnClientHyDraw32BitDataService().GetComponentTypesWithSymbol(applicationID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetComponentType(applicationID, IsSubSystem, "")
        End If
    End Function
    ''' <summary>
    ''' Gets the component types listed for accessories, by application ID.
    ''' </summary>
    Public Function GetComponentTypeAcce(ByVal appID As Integer) As DataTable
        If MDataInterface.UseWCFService Then

            Try
                Return returnClientHyDraw32BitDataService().GetComponentTypeAcce(appID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try

        Else
            Return oDataComponent.GetComponentTypeAcce(appID)
        End If
    End Function

#End Region
#Region "Manufacturer"

    Public Function GetManufacturersWithComponentData() As DataTable
        If MDataInterface.UseWCFService Then

            Try
                ' Written without parentheses; late binding resolves it at run time as a
                ' parameterless method call on the returned client.
                Return returnClientHyDraw32BitDataService.GetManufacturersWithComponentData
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetManufacturersWithComponentData()
        End If
    End Function

    Public Function GetManufacturers() As DataTable
        If MDataInterface.UseWCFService Then

            Try
                ' Same late-bound parameterless call pattern as the manufacturers-with-data query
                ' above.
                Return returnClientHyDraw32BitDataService.GetManufacturers
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetManufacturers()
        End If
    End Function
#End Region
End Class
