Imports System.Data
Imports System.Data.OleDb
Imports System
Imports System.EventArgs

Public Class GeometryData
    Implements IDisposable

    ''' <summary>
    ''' OLE DB connection used only by the private ExecuteScalar and adapter helpers below; those
    ''' helpers run their SQL against it as it stands.
    ''' </summary>
    Private oConn As OleDb.OleDbConnection
    Private disposedValue As Boolean = False        ' To detect redundant calls
    Private Const msgCaption As String = "HyDraw Geometry"

    ''' <summary>
    ''' Typed as Object, so every call on it is late bound and resolved at run time; it is set only
    ''' when UseWCFService() is True at construction.
    ''' </summary>
    Private clientHyDraw32BitDataService As Object
    Private oResManager As New VestLocalization.ResManager

    ''' <summary>
    ''' Local data manager, created only when the service is not used; Dispose relies on it being
    ''' set in that mode.
    ''' </summary>
    Private oGeoData As HyDrawDataManagerForApp.GeometryData

    Private objutility As HyDrawCAD2024_Utility.CUtility = Nothing

    ''' <summary>
    ''' UseWCFService() picks the data source once here, and every method below asks it again on
    ''' each call rather than storing the answer.
    ''' </summary>
    Public Sub New()

        objutility = New HyDrawCAD2024_Utility.CUtility
        With objutility
            If UseWCFService() = True Then
                clientHyDraw32BitDataService = New Object
                Try
                    clientHyDraw32BitDataService.Open()
                    ' The service-side geometry connection is opened right after the client, using
                    ' the same DataPath the local manager would get.
                    clientHyDraw32BitDataService.OpenConnection_GeometryData(.DataPath.ToString)

                Catch ex As Exception
                    ' Matching on the simple type name catches any exception class with that name,
                    ' such as the WCF ProtocolException or EndpointNotFoundException, without
                    ' referencing the exception types themselves.
                    If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                        MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
                    Else
                        MsgBox(oResManager.GetString("Error") & ex.Message)
                    End If
                End Try
            Else
                ' The parentheses around objutility pass a copy of the reference, so the manager
                ' cannot replace this class's utility even through a ByRef parameter.
                oGeoData = New HyDrawDataManagerForApp.GeometryData(.DataPath.ToString, (objutility))
            End If

        End With
    End Sub

#Region "IDisposable Support"
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

                If UseWCFService() = True Then
                    If Not (clientHyDraw32BitDataService Is Nothing) Then
                        Try
                            ' The service is told to close its geometry connection before the
                            ' client channel itself is closed.
                            clientHyDraw32BitDataService.CloseConnection_GeometryData()
                        Catch ex As Exception
                            MsgBox("Error Dispose Geometry")
                        Finally
                            ' This sits in Finally so the channel is closed even when
                            ' CloseConnection_GeometryData throws; a Faulted or Closed channel is
                            ' left as is, since Close is attempted only in the Created or Opened
                            ' state.
                            If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Or clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                                clientHyDraw32BitDataService.Close()
                            End If
                        End Try
                    End If
                Else
                    oGeoData.Dispose()
                End If

                clientHyDraw32BitDataService = Nothing
            End If

        End If
        ' Set even when disposing is False, so a later Dispose(True) does nothing.
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' An Opened client is reused. A Created client is opened and returned. Every other case falls
    ''' through to build a new client: no client, Faulted (aborted first), Closed, any other state,
    ''' or an exception while reopening.
    ''' </summary>
    Public Function returnClientHyDraw32BitDataService() As Object

        Try
            If clientHyDraw32BitDataService IsNot Nothing Then
                If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Then
                    clientHyDraw32BitDataService.Open()
                    With objutility
                        clientHyDraw32BitDataService.OpenConnection_GeometryData(.DataPath.ToString)
                    End With
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Faulted Then
                    clientHyDraw32BitDataService.Abort()
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Closed Then
                    clientHyDraw32BitDataService = Nothing
                End If
            End If
        Catch ex As Exception
            MsgBox(oResManager.GetString("Error") & ex.Message)
        End Try

        ' The rebuilt client is returned even if opening it failed, so the caller's next call on
        ' it can throw into that caller's own Catch.
        clientHyDraw32BitDataService = Nothing
        clientHyDraw32BitDataService = New Object
        Try
            clientHyDraw32BitDataService.Open()
            With objutility
                clientHyDraw32BitDataService.OpenConnection_GeometryData(.DataPath.ToString)
            End With
        Catch ex As Exception
            If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
            Else
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End If
        End Try
        Return clientHyDraw32BitDataService
    End Function

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' With the service, a failed call shows the message and yields Nothing. The local manager is
    ''' called outside any Try, so its exceptions reach the caller.
    ''' </summary>
    Public Function GetLinkDataByModelCodeID(ByVal modelCodeID As Integer) As DataTable
        Dim dt As DataTable

        If UseWCFService() = True Then

            Try
                dt = returnClientHyDraw32BitDataService().GetLinkDataByModelCodeID_CAD(modelCodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                dt = Nothing
            End Try
        Else
            dt = oGeoData.GetLinkDataByModelCodeID(modelCodeID)
        End If
        Return dt

    End Function

    ''' <summary>
    ''' ID is Int16, so a caller passing an Integer above 32767, for example 40000, fails in the
    ''' conversion before this method runs; the local path calls GetFileDataByID.
    ''' </summary>
    Public Function GetFileDetailByID(ByVal ID As Int16) As DataTable

        Dim dt As DataTable

        If UseWCFService() = True Then

            Try
                dt = returnClientHyDraw32BitDataService().GetFileDetailByID(ID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                dt = Nothing
            End Try
        Else
            dt = oGeoData.GetFileDataByID(ID)
        End If
        Return dt

    End Function

    ''' <summary>
    ''' Only OleDbException is turned into Nothing; any other exception from Fill propagates, and
    ''' the adapter is disposed by Using either way.
    ''' </summary>
    Private Function FillUsingAdapterAndReturnDataTable(ByVal sqlselectCommand As String, ByVal TableName As String) As DataTable
        Dim dt As New DataTable(TableName)
        Try
            Using da As New OleDbDataAdapter(sqlselectCommand, oConn)
                da.Fill(dt)
            End Using
            Return dt
        Catch ex As OleDbException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' FolderPath is ByRef so the chosen source can fill it, while the Boolean result comes
    ''' straight from that source; a failed service call gives False.
    ''' </summary>
    Public Function GetFolderPathByFolderID(ByRef PathID As Integer, ByRef FolderPath As String) As Boolean

        If UseWCFService() = True Then
            Try

                Return returnClientHyDraw32BitDataService().GetFolderPathByFolderID(PathID, FolderPath)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else

            Return oGeoData.GetFolderPathByFolderID(PathID, FolderPath)

        End If

    End Function

    ''' <summary>
    ''' A failed service call shows the message and returns Nothing instead of a file name.
    ''' </summary>
    Public Function GetFileNameByID(ByVal ID As Int16) As String
        If UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetFileNameByID(ID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oGeoData.GetFileNameByID(ID)
        End If
    End Function

    Private Function GetStringValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As String
        Dim result As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        ' A missing row yields String.Empty. A DBNull value also turns into an empty string,
        ' because its ToString is empty.
        If result Is Nothing Then Return String.Empty
        Return result.ToString
    End Function

    Private Function GetBooleanValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Boolean
        Dim result As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            ' Convert.ToBoolean(Nothing) gives False. DBNull or text such as "yes" throws, and
            ' that is caught below, so every failure reads as False.
            Return Convert.ToBoolean(result)
        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Function GetValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Object
        Dim oCmd As OleDbCommand
        Try
            oCmd = New OleDbCommand(sqlCommandText, oConn)
            ' ExecuteScalar returns the first column of the first row, so a query with no rows and
            ' a query that throws both give Nothing to the callers.
            Return oCmd.ExecuteScalar
        Catch ex As Exception
            Return Nothing
        Finally
            oCmd = Nothing
        End Try
    End Function

    Public Function isWebFolder(ByVal folderPath As String) As Boolean

        If UseWCFService() = True Then
            Try
                ' The service call is named isWebFolder_GeometryData and the local call
                ' isWebFolder; a service failure reads as False.
                Return returnClientHyDraw32BitDataService().isWebFolder_GeometryData(folderPath)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oGeoData.isWebFolder(folderPath)
        End If

    End Function

    Public Function GetCategories() As DataTable

        If UseWCFService() = True Then

            Try
                ' Called without parentheses, which late binding accepts for a parameterless
                ' member; a failure returns Nothing rather than an empty table.
                Return returnClientHyDraw32BitDataService().GetCategories_GeometryData
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else

            Return oGeoData.GetCategories()
        End If
    End Function

    Public Function GetGeometry(ByVal Category As String, ByVal FileName As String) As DataTable

        Dim dt As DataTable

        If UseWCFService() = True Then
            Try
                ' Category and FileName are passed through unchanged to whichever source is
                ' active; a service failure leaves dt as Nothing.
                dt = returnClientHyDraw32BitDataService().GetGeometry_GeometryData(Category, FileName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                dt = Nothing
            End Try
        Else
            dt = oGeoData.GetGeometry(Category, FileName)
        End If
        Return dt

    End Function


    Public Function GetCategoryID(ByVal Category As String) As Integer

        If UseWCFService() = True Then
            Try
                Return returnClientHyDraw32BitDataService().GetCategoryID_GeometryData(Category)
            Catch ex As Exception
                Dim msg As String
                msg = oResManager.GetString("Error")
                MsgBox(msg & ex.Message)
                ' On a failed service call 0 is returned, the same value the integer helper below
                ' gives for no result.
                Return 0
            End Try
        Else
            Return oGeoData.GetCategoryID(Category)
        End If
    End Function

    Private Function GetIntegerValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Integer
        Dim result As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            ' Convert.ToInt32(Nothing) is 0 and "12" gives 12. Text such as "abc" throws, and
            ' Return Nothing below then becomes 0, because Nothing converts to an Integer's
            ' default.
            Return Convert.ToInt32(result)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function AddQuotes(ByVal oStr As String) As String
        ' For example, abc becomes 'abc'; the text inside is joined unchanged between the two
        ' single quotes.
        Return "'" & oStr & "'"
    End Function
End Class
