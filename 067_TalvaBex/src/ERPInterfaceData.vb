Imports System.Data.SqlClient
Imports System.Data
Imports HyDrawDataManagerForApp
Imports Autodesk.AutoCAD.DatabaseServices
Imports VestLocalization
Imports System.ServiceModel
Imports System.ServiceModel.Description
''' <summary>
''' Wraps spreadsheet queries so callers get a DataTable either from the service client or from the
''' local ERPInterface object, depending on what UseWCFService returns. The constructor sets up
''' whichever one is used, and Dispose releases it.
''' </summary>
Public Class ERPInterfaceData
    Implements IDisposable
    Private oResManager As New VestLocalization.ResManager
    ''' <summary>
    ''' Typed as Object, so State, Open, ReadExcel and the connection calls are bound at run time.
    ''' returnClientHyDraw32BitDataService replaces it when it is faulted or closed.
    ''' </summary>
    Private clientHyDraw32BitDataService As Object
    Private oDataPath As String
    Private OERPExcelPath As String
    ''' <summary>
    ''' Assigned only when UseWCFService is False at construction; otherwise it stays Nothing.
    ''' </summary>
    Private oERPInterface As HyDrawDataManagerForApp.ERPInterface


    ''' <summary>
    ''' On a service error the message is shown and Nothing is returned, so callers must handle a
    ''' Nothing table. Exceptions from the local path are not caught here.
    ''' </summary>
    Public Function ReadExcel(ByVal sqlReadExcel As String) As DataTable

        If UseWCFService() Then
            Try
                ' The client is fetched through returnClientHyDraw32BitDataService on every query,
                ' so a faulted or closed client is rebuilt before the query runs.
                Return returnClientHyDraw32BitDataService().ReadExcel(sqlReadExcel, OERPExcelPath)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") + ex.Message)
                Return Nothing
            End Try
        Else
            Return oERPInterface.ReadExcel(sqlReadExcel)
        End If
    End Function
    ''' <summary>
    ''' Returns the current client when it is Opened, and opens it when it is only Created. Any
    ''' other state, or an exception while checking, falls through to building and opening a new
    ''' client.
    ''' </summary>
    Public Function returnClientHyDraw32BitDataService() As Object
        Try
            If clientHyDraw32BitDataService IsNot Nothing Then
                If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Then
                    clientHyDraw32BitDataService.Open()
                    clientHyDraw32BitDataService.OpenConnection_ERPInterface(OERPExcelPath)
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Faulted Then
                    ' Control does not return after Abort; it continues to the rebuild below.
                    clientHyDraw32BitDataService.Abort()
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Closed Then
                    clientHyDraw32BitDataService = Nothing
                End If
            End If
        Catch ex As Exception
            MsgBox(oResManager.GetString("Error") + ex.Message)
        End Try
        ' Reached for a Nothing, Faulted or Closed client, for any state other than Opened or
        ' Created, and after an exception above.
        clientHyDraw32BitDataService = Nothing
        clientHyDraw32BitDataService = New Object
        Try
            clientHyDraw32BitDataService.Open()
            clientHyDraw32BitDataService.OpenConnection_ERPInterface(OERPExcelPath)
        Catch ex As Exception
            ' The type is matched by its name as a string. Either way, the client is still
            ' returned after a failed open.
            If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), , "ERP Interface")
            Else
                MsgBox(oResManager.GetString("Error") + ex.Message)
            End If
        End Try
        Return clientHyDraw32BitDataService
    End Function
    ''' <summary>
    ''' Opens the component-data connection here, while returnClientHyDraw32BitDataService opens the
    ''' ERP connection. Errors are only shown, and construction still completes.
    ''' </summary>
    Sub New(ByVal oERPPath As String)
        OERPExcelPath = oERPPath
        If UseWCFService() Then
            clientHyDraw32BitDataService = New Object
            Try
                clientHyDraw32BitDataService.Open()
                clientHyDraw32BitDataService.OpenConnection_ComponentData(OERPExcelPath)
            Catch ex As Exception
                If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                    MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), , "ERP Interface")
                Else
                    MsgBox(oResManager.GetString("ErrorComponentData") + ex.Message)
                End If

            End Try

        Else
            oERPInterface = New HyDrawDataManagerForApp.ERPInterface(OERPExcelPath)
        End If

    End Sub

#Region "IDisposable Support"
    Private disposed As Boolean = False

    ''' <summary>
    ''' The disposed flag is set only when disposing is True.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                If UseWCFService() = True Then
                    If clientHyDraw32BitDataService IsNot Nothing Then
                        Try
                            Try
                                ' Errors here are swallowed so that the Finally block still closes
                                ' the client.
                                clientHyDraw32BitDataService.CloseConnection_ComponentData()
                            Catch ex As Exception

                            End Try
                        Finally
                            ' Close is called only from the Created or Opened states; a client in
                            ' any other state is just dropped.
                            If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Or clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                                clientHyDraw32BitDataService.Close()
                            End If
                        End Try

                    End If
                End If
                clientHyDraw32BitDataService = Nothing

                disposed = True
            End If
        End If
        ' This sits outside the disposed check, so it runs on every call. Setting the field to
        ' Nothing keeps repeated calls from disposing the object twice.
        If oERPInterface IsNot Nothing Then
            oERPInterface.Dispose()
            oERPInterface = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub
#End Region

End Class
