Imports HyDrawControls.Utility

''' <summary>
''' Stores nodes as four parallel arrays that share one index. Slot 0 is created by the constructor
''' but AddNode never fills it, so stored nodes occupy indices 1 through getCount.
''' </summary>
Friend Class CNodeData
    Private mvarNodeID() As String
    Private mvarNodeName() As String
    Private mvarNodeParentID() As String
    Private mvarNodeTag() As String
    Private mvarCount As Short
    Private Sub Class_Initialize_Renamed()
        mvarCount = 0
        ReDim mvarNodeID(mvarCount)
        ReDim mvarNodeName(mvarCount)
        ReDim mvarNodeParentID(mvarCount)
        ReDim mvarNodeTag(mvarCount)
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Public Sub AddNode(ByVal oNodeID As String, ByVal oParenID As String, ByVal oNodeName As String, ByVal oNodeTag As String)
        ' Each call grows all four arrays by one with ReDim Preserve and writes at the new count,
        ' so after two calls getCount returns 2 and the nodes sit at indices 1 and 2. CShort
        ' throws an OverflowException once the count would pass 32767.
        mvarCount = CShort(mvarCount + 1)
        ReDim Preserve mvarNodeID(mvarCount)
        ReDim Preserve mvarNodeName(mvarCount)
        ReDim Preserve mvarNodeParentID(mvarCount)
        ReDim Preserve mvarNodeTag(mvarCount)
        mvarNodeID(mvarCount) = oNodeID
        mvarNodeName(mvarCount) = oNodeName
        mvarNodeParentID(mvarCount) = oParenID
        mvarNodeTag(mvarCount) = oNodeTag
    End Sub
    Public Function getCount() As Short
        getCount = mvarCount
    End Function
    Public Function getNodeTag(ByVal Index As Short) As String

        ' The getters index the arrays directly: index 0 yields the unfilled slot, and an index
        ' above getCount throws IndexOutOfRangeException.
        getNodeTag = mvarNodeTag(Index)

    End Function
    Public Function getNodeID(ByVal Index As Short) As String
        getNodeID = mvarNodeID(Index)
    End Function
    Public Function getNodeName(ByVal Index As Short) As String
        getNodeName = mvarNodeName(Index)

    End Function
    Public Function getNodeParentID(ByVal Index As Short) As String
        getNodeParentID = mvarNodeParentID(Index)

    End Function

    '''''''''''''''''''''''''''''This function has been added as the data interface has changed.
    Public Function GetSymbolDetailsByDrawingName(ByVal strDatabasePath As String, ByVal strDrawingName As String, ByRef strPath As String, ByRef strSymbolType As String, ByRef strCompType As String, ByRef strMsg As String) As Boolean
        Dim ocommand As New TalvaBex.SymbolLibraryData(strDatabasePath)
        Dim dt As DataTable
        Try
            dt = ocommand.GetSymbolDetailsByDrawingName(strDrawingName)
        Finally
            ' The library data object is disposed right after this query, so only the returned
            ' DataTable is read below.
            If Not ocommand Is Nothing Then
                ocommand.Dispose()
                ocommand = Nothing
            End If
        End Try
        Dim oHyDrawGenData As New TalvaBex.HyDrawGenData
        Dim oComponent As New TalvaBex.ComponentData
        Try
            ' The loop returns True on its first pass, so only the first matching row fills the
            ' ByRef outputs. With no rows it falls through to Return False.
            For i = 0 To dt.Rows.Count - 1
                strPath = CStr(dt.Rows(i).Item("Path"))
                strSymbolType = oHyDrawGenData.GetApplicationName(CInt(dt.Rows(i).Item("ApplicationID")))
                strCompType = oComponent.GetCompTypeFromCompTypeID(CInt(dt.Rows(i).Item("ComponentTypeID")))
                Return True
            Next
        Catch ex As Exception
            strMsg = ex.Message
            Return False
        Finally
            If Not oComponent Is Nothing Then
                oComponent.Dispose()
                oComponent = Nothing
            End If
            If Not oHyDrawGenData Is Nothing Then
                oHyDrawGenData.Dispose()
                oHyDrawGenData = Nothing
            End If
            dt = Nothing
        End Try
        Return False
    End Function
End Class
