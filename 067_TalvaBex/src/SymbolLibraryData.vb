Imports System.Windows.Forms
Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports HyDrawDataManagerForApp


''' <summary>
''' Exposes the symbol library's folder and symbol operations and sends each call either to a
''' late-bound service client or to a local LibrariesData object, depending on UseWCFService().
''' The service branches catch every exception, show it in a message box and return a default
''' value (False, 0 or Nothing), so callers never see the exception itself.
''' </summary>
Public Class SymbolLibraryData
    Implements IDisposable


    ''' <summary>
    ''' Local library object, assigned only when the constructor takes the non-service path, and
    ''' released again in Dispose.
    ''' </summary>
    Private oLibraryData As LibrariesData
    ''' <summary>
    ''' Title used for the message box that asks the user to restart the background service.
    ''' </summary>
    Const msgCaption As String = "HyDraw Data Manager"

    ''' <summary>
    ''' Held as Object, so every call on it is late-bound and resolved by member name at
    ''' runtime. Its State is read against the CommunicationState values to decide whether to
    ''' reuse, reopen or rebuild it.
    ''' </summary>
    Private clientHyDraw32BitDataService As Object
    ''' <summary>
    ''' Library path given to the constructor, kept so that a rebuilt or reopened client can
    ''' register the same library again.
    ''' </summary>
    Dim providedLibraryPath As String
    Private oResManager As ResManager
    ''' <summary>
    ''' Supplies DataPath, which is sent with the library path whenever a library connection is
    ''' opened, locally or through the service.
    ''' </summary>
    Dim objUtility As CUtility = Nothing
    ''' <summary>
    ''' Shared across all instances in the process, so the display-order reset in
    ''' checkDisplayOrderFunction runs once per process, not once per instance.
    ''' </summary>
    Public Shared CheckDisplayOrder As Boolean = False

    Public Sub New(ByVal libraryDataPath As String)
        ' Runs before any connection is made, so the first library opened in the process
        ' already sees the reset display-order flag.
        checkDisplayOrderFunction()
        oResManager = New ResManager
        objUtility = New CUtility
        With objUtility
            'WCFServiceChange
            If UseWCFService() Then
                clientHyDraw32BitDataService = New Object
                Try
                    ' Open must come before OpenConnection_LibrariesData, because the
                    ' library-level call goes through the opened channel.
                    clientHyDraw32BitDataService.Open()
                    clientHyDraw32BitDataService.OpenConnection_LibrariesData(libraryDataPath, .DataPath.ToString())
                Catch ex As Exception

                    ' The exception is matched by its type name as a string. These two names
                    ' get the restart-service message, and any other exception shows the
                    ' generic error text followed by its message. Nothing is rethrown, so the
                    ' instance is still built after a failed connection and later calls try
                    ' again through returnClientHyDraw32BitDataService.
                    If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                        MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
                    Else
                        MsgBox(oResManager.GetString("Error") & ex.Message)
                    End If


                End Try

            Else
                oLibraryData = New LibrariesData(libraryDataPath, .DataPath.ToString(), objUtility)
            End If
            ' Stored on both paths, but only the reconnect logic reads it.
            providedLibraryPath = libraryDataPath
        End With


    End Sub

    Public Sub checkDisplayOrderFunction()
        ' For example, the first instance finds CheckDisplayOrder False, sets
        ' LibrariesData.IsDisplayOrderChecked to False and the shared flag to True. A second
        ' instance finds True and leaves LibrariesData's flag alone.
        If Not CheckDisplayOrder Then
            LibrariesData.IsDisplayOrderChecked = False
            CheckDisplayOrder = True
        End If
    End Sub
#Region "IDisposable Support"
    ''' <summary>
    ''' Set to True after the first Dispose call, so a second call does nothing.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

                If UseWCFService() Then
                    If (Not clientHyDraw32BitDataService Is Nothing) Then

                        Try
                            Try
                                ' The inner Try swallows any failure to close the library
                                ' connection, so the Finally block still gets to close the
                                ' channel.
                                clientHyDraw32BitDataService.CloseConnection_LibrariesData()
                            Catch ex As Exception

                            End Try

                        Finally
                            ' Close is called only in the Created or Opened state. A Faulted
                            ' channel is aborted, and an already Closed one is left alone here.
                            If (clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created) Or (clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened) Then

                                clientHyDraw32BitDataService.Close()
                            ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Faulted Then
                                clientHyDraw32BitDataService.Abort()
                            End If
                        End Try

                    End If

                Else
                    oLibraryData.Dispose()

                End If


                ' Both references are cleared after disposing, whichever path was used.
                clientHyDraw32BitDataService = Nothing

                oLibraryData = Nothing
            Else
                oLibraryData.Dispose()
                oLibraryData = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Cleanup has already run, so the runtime is told not to call a finalizer for this
        ' instance.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    'WCFServiceChange
    Public Function returnClientHyDraw32BitDataService()
        ' Returns the current client when it is usable. In the Created state it opens the
        ' client and registers the stored library first. A Faulted client is aborted and a
        ' Closed one dropped, and both then fall through to building a new client. An
        ' exception on this path is shown and also falls through to the rebuild.
        Try
            If clientHyDraw32BitDataService IsNot Nothing Then
                If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                    Return clientHyDraw32BitDataService
                ElseIf clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Then
                    clientHyDraw32BitDataService.Open()
                    If (objUtility Is Nothing) Then
                        objUtility = New CUtility
                    End If
                    With objUtility
                        clientHyDraw32BitDataService.OpenConnection_LibrariesData(providedLibraryPath, .DataPath.ToString())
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

        ' Rebuild path: reached when the client was Nothing, Faulted, Closed or in any other
        ' state, or after an exception above. A new client is opened and the library is
        ' registered again with the stored path and DataPath.
        If clientHyDraw32BitDataService IsNot Nothing Then
            Try
                clientHyDraw32BitDataService.Abort()
            Catch ex As Exception
            End Try
        End If
        clientHyDraw32BitDataService = Nothing
        clientHyDraw32BitDataService = New Object
        Try
            clientHyDraw32BitDataService.Open()
            If (objUtility Is Nothing) Then
                objUtility = New CUtility
            End If
            With objUtility
                clientHyDraw32BitDataService.OpenConnection_LibrariesData(providedLibraryPath, .DataPath.ToString())
            End With
        Catch ex As Exception

            If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
            Else
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End If

        End Try

        ' The new client is returned even if opening it failed. The caller's own call on it
        ' then throws, and the caller's Try shows a second message and returns its default
        ' value.
        Return clientHyDraw32BitDataService

    End Function

    Public Function EditMenuItem(ByVal NodeID As Integer, ByVal NodeName As String) As Boolean
        If UseWCFService() Then
            Try
                ' Every service-backed member below reaches the service through
                ' returnClientHyDraw32BitDataService, so each call can transparently reopen a
                ' dropped connection first.
                Return returnClientHyDraw32BitDataService().EditMenuItem(NodeID, NodeName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLibraryData.EditMenuItem(NodeID, NodeName)
        End If
    End Function

    Public Function UpdateDateModified(ByVal SymbolName As String, Optional ByVal IsSubSystem As Boolean = False) As Boolean
        If UseWCFService() Then
            Try
                ' IsSubSystem is passed on only to the local object. The service call receives
                ' just the symbol name.
                Return returnClientHyDraw32BitDataService().UpdateDateModified(SymbolName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLibraryData.UpdateDateModified(SymbolName, IsSubSystem)
        End If
    End Function

    'OverLoadWCFChange 
    Public Function GetMenuData() As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetMenuData()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' Returns Nothing on a service error, so callers must check for a missing
                ' table before reading rows.
                Return Nothing
            End Try
        Else
            Return oLibraryData.GetMenuData()
        End If
    End Function

    Public Function GetPageData(ByVal NodeID As Integer) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetPageData(NodeID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' The local path calls GetPageDataNew, while the service path calls GetPageData.
            Return oLibraryData.GetPageDataNew(NodeID)
        End If
    End Function

    Public Function GetSymbolDetailsByDrawingName(ByVal oDrawingName As String) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetSymbolDetailsByDrawingName(oDrawingName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oLibraryData.GetSymbolDetailsByDrawingName(oDrawingName)
        End If
    End Function

    Public Function AddNewSymbolData(ByVal DrawingName As String, ByVal NodeID As Integer, ByVal path As String, ByVal compType As String, ByVal symbolType As String, ByVal IsStackable As Boolean) As Boolean
        If UseWCFService() Then
            Try
                ' Returns False when the service call fails. The message box is the only place
                ' the error is reported.
                Return returnClientHyDraw32BitDataService().AddNewSymbolData(DrawingName, NodeID, path, compType, symbolType, IsStackable)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLibraryData.AddNewSymbolData(DrawingName, NodeID, path, compType, symbolType, IsStackable)
        End If
    End Function
    'WCFServiceChange
    Public Function IsMenuItemExist(ByVal ParentNodeID As Integer, ByVal NodeID As Integer, ByVal NodeName As String) As Boolean
        If UseWCFService() Then
            Try
                ' This overload also takes the node's own ID and maps to the service's
                ' IsMenuItemExist_withNodeID. The shorter overload below checks only the
                ' parent ID and name.
                Return returnClientHyDraw32BitDataService().IsMenuItemExist_withNodeID(ParentNodeID, NodeID, NodeName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' A failed service call returns False, which reads the same as "no such item
                ' exists".
                Return False
            End Try
        Else
            Return oLibraryData.IsMenuItemExist(ParentNodeID, NodeID, NodeName)
        End If
    End Function

    Public Function IsMenuItemExist(ByVal ParentNodeID As Integer, ByVal NodeName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().IsMenuItemExist(ParentNodeID, NodeName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLibraryData.IsMenuItemExist(ParentNodeID, NodeName)
        End If
    End Function

    Public Sub DeleteFolderAndSymbol(ByVal FolderID As Integer, ByVal SymbolLibraryPath As String)
        If UseWCFService() Then
            Try
                returnClientHyDraw32BitDataService().DeleteFolderAndSymbol(FolderID, SymbolLibraryPath)
            Catch ex As Exception
                ' No result is returned, so a failed delete is reported only by the message
                ' box.
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End Try
        Else
            oLibraryData.DeleteFolderAndSymbol(FolderID, SymbolLibraryPath)
        End If
    End Sub

    Public Sub DeleteFolderAndSymbol(ByVal FolderID As Integer, ByVal SymbolLibraryPath As String, ByVal SymbolLibrary As String)
        If UseWCFService() Then
            Try
                ' SymbolLibrary is used only on the local path. The service call gets the same
                ' two arguments as the overload above.
                returnClientHyDraw32BitDataService().DeleteFolderAndSymbol(FolderID, SymbolLibraryPath)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End Try
        Else
            oLibraryData.DeleteFolderAndSymbol(FolderID, SymbolLibraryPath, SymbolLibrary)
        End If
    End Sub

    Public Function DeleteSymbolDrawingName(ByVal strDrawingName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().DeleteSymbolDrawingName(strDrawingName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oLibraryData.DeleteSymbolDrawingName(strDrawingName)
        End If
    End Function

    Public Function GetMenuItemID(ByVal ParentNodeID As Integer, ByVal NodeName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetMenuItemID(ParentNodeID, NodeName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' Nothing converted to Integer is 0, so a service failure returns ID 0.
                Return Nothing
            End Try
        Else
            Return oLibraryData.GetMenuItemID(ParentNodeID, NodeName)
        End If
    End Function

    Public Function AddMenuItem(ByVal ParentNodeID As Integer, ByVal NodeName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().AddMenuItem(ParentNodeID, NodeName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' Nothing converted to Boolean is False, so a service failure reads as "not
                ' added".
                Return Nothing
            End Try
        Else
            Return oLibraryData.AddMenuItem(ParentNodeID, NodeName)
        End If
    End Function

    Public Function SearchSymbols(ByVal ComponentTypeID() As Integer) As DataTable
        ' This member and all those below call the local library object directly, with no
        ' service branch. They therefore depend on the object the constructor creates only
        ' when the service is not in use.
        Return oLibraryData.SearchSymbols(ComponentTypeID)
    End Function

    Public Function GetManuDataWithComponentType(ByVal ComponentTypeID() As Integer) As DataTable
        ' Forwards to GetCompleteManuDataWithComponentType, a method whose name differs from
        ' this wrapper's.
        Return oLibraryData.GetCompleteManuDataWithComponentType(ComponentTypeID)
    End Function

    ''' <summary>
    ''' Overloaded on a collection of component-type IDs or on a single ID, and each overload
    ''' forwards to the matching local overload.
    ''' </summary>
    Public Function GetDwgNameandPathbyCompID(ByVal ComponentTypeIDs As Collection) As DataTable
        Return oLibraryData.GetDwgNameAndPathbyCompID(ComponentTypeIDs)
    End Function

    Public Function GetDwgNameandPathbyCompID(ByVal ComponentTypeID As Integer) As DataTable
        Return oLibraryData.GetDwgNameAndPathbyCompID(ComponentTypeID)
    End Function

    Public Function GetComponentTypeIDsUsed() As DataTable
        Return oLibraryData.GetComponentTypeIDsUsed()
    End Function

    Public Function GetComponentTypeIDFromNode(ByVal NodeID As Integer) As DataTable
        Return oLibraryData.GetComponentTypeIDFromNode(NodeID)
    End Function

    ''' <summary>
    ''' Returns the Integer produced by the local UpdateDisplayOrder call, passing the order
    ''' value and drawing name through unchanged.
    ''' </summary>
    Public Function UpdateDisplayOrder(ByVal DrawingOrder As Integer, ByVal oDrawingName As String) As Integer
        Return oLibraryData.UpdateDisplayOrder(DrawingOrder, oDrawingName)
    End Function

    Public Function UpdateSymbolFolder(ByVal SymbolName As String, ByVal Node As String) As Boolean
        Return oLibraryData.UpdateSymbolFolder(SymbolName, Node)
    End Function

    ''' <summary>
    ''' Both IDs are passed as strings, unlike the Integer IDs used by the other node methods.
    ''' </summary>
    Public Sub ChangeParentFolder(ByVal NewParentID As String, ByVal NodeID As String)
        oLibraryData.ChangeParentFolder(NewParentID, NodeID)
    End Sub

    ''' <summary>
    ''' Takes two node IDs and leaves the reordering entirely to the local library object.
    ''' </summary>
    Public Sub ChangeNodeOrder(ByVal FirstNodeID As Integer, ByVal SecondNodeID As Integer)
        oLibraryData.ChangeNodeOrder(FirstNodeID, SecondNodeID)
    End Sub

    Public Function GetSymbolNodeID(ByVal oDrawingName As String) As Integer
        Return oLibraryData.GetSymbolNodeID(oDrawingName)
    End Function

    ''' <summary>
    ''' The member name is spelled as it stands in LibrariesData, and all four values are
    ''' forwarded unchanged.
    ''' </summary>
    Public Function UpdateSymbolPropery(ByVal SymbolName As String, ByVal ComponentType As String, ByVal Application As String, ByVal IsStackable As Boolean) As Boolean
        Return oLibraryData.UpdateSymbolPropery(SymbolName, ComponentType, Application, IsStackable)
    End Function

    Public Function FetchDataTablebyDrawingNames(ByVal dwgsList As Collection) As DataTable
        Return oLibraryData.FetchDataTablebyDrawingNames(dwgsList)
    End Function

    Public Function GetCountByDrawingName(ByVal newDwgName As String) As Integer
        Return oLibraryData.GetCountByDrawingName(newDwgName)
    End Function

    Public Function GetSymbolListForNodeID(ByVal NodeID As Integer) As DataTable
        Return oLibraryData.GetSymbolListForNodeID(NodeID)
    End Function

    ''' <summary>
    ''' Unlike AddNewSymbolData, this takes numeric application and component-type IDs plus
    ''' explicit creation, modification and sort-order values, and calls the local object only.
    ''' </summary>
    Public Function AddNewSymbolDataNew(ByVal DrawingName As String, ByVal NodeID As Integer, ByVal path As String, ByVal ApplicationID As Integer, ByVal ComponentTypeId As Integer, ByVal IsStackable As Boolean, ByVal dateCreated As DateTime, ByVal dateModified As DateTime, ByVal SortOrder As Integer, ByVal VESTModified As DateTime, ByVal ModifiedBy As String) As Boolean
        Return oLibraryData.AddNewSymbolDataNew(DrawingName, NodeID, path, ApplicationID, ComponentTypeId, IsStackable, dateCreated, dateModified, SortOrder, VESTModified, ModifiedBy)
    End Function

    Public Function UpdateNodeID(ByVal NewNodeID As Integer, ByVal OldNodeID As Integer) As Boolean
        ' Forwards to UpdateNodeId, which differs from this wrapper only in letter case.
        Return oLibraryData.UpdateNodeId(NewNodeID, OldNodeID)
    End Function

    Public Sub CheckMissingColumnAndInsertNew()
        ' Runs the local column check on the opened library data and returns nothing.
        oLibraryData.CheckMissingColumnAndInsertNew()
    End Sub


End Class
