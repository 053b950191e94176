Public Class CNodeData

    ''' <summary>
    ''' Four parallel arrays, indexed from 1 to getCount like the other list classes. Index 0 is
    ''' never filled.
    ''' </summary>
    Dim mvarNodeID() As String
    Dim mvarNodeName() As String
    Dim mvarNodeParentID() As String
    Dim mvarNodeTag() As String
    Dim mvarCount As Short

    Private Sub Class_Initialize_Renamed()
        mvarCount = 0
        ReDim mvarNodeID(mvarCount)
        ReDim mvarNodeName(mvarCount)
        ReDim mvarNodeParentID(mvarCount)
        ReDim mvarNodeTag(mvarCount)

    End Sub

    Sub New()
        Class_Initialize_Renamed()

    End Sub

    ''' <summary>
    ''' The parent ID is the second argument and the name is the third. For example, AddNode("7",
    ''' "3", "Pumps", "F") on an empty list makes getCount return 1, getNodeName(1) return "Pumps"
    ''' and getNodeParentID(1) return "3".
    ''' </summary>
    Sub AddNode(ByVal oNodeID As String, ByVal oParenID As String, ByVal oNodeName As String, ByVal oNodeTag As String)

        mvarCount = mvarCount + 1

        ReDim Preserve mvarNodeID(mvarCount)
        ReDim Preserve mvarNodeName(mvarCount)
        ReDim Preserve mvarNodeParentID(mvarCount)
        ReDim Preserve mvarNodeTag(mvarCount)

        mvarNodeID(mvarCount) = oNodeID
        mvarNodeName(mvarCount) = oNodeName
        mvarNodeParentID(mvarCount) = oParenID
        mvarNodeTag(mvarCount) = oNodeTag

    End Sub

    Function getCount() As Short
        getCount = mvarCount

    End Function

    Function getNodeTag(ByVal Index As Short) As String
        getNodeTag = mvarNodeTag(Index)

    End Function
    Function getNodeID(ByVal Index As Short) As String
        getNodeID = mvarNodeID(Index)

    End Function

    Function getNodeName(ByVal Index As Short) As String
        getNodeName = mvarNodeName(Index)

    End Function

    Function getNodeParentID(ByVal Index As Short) As String
        getNodeParentID = mvarNodeParentID(Index)

    End Function
    ''' <summary>
    ''' Queries the library database at strDatabasePath by drawing name and fills strPath,
    ''' strSymbolType and strCompType from the first matching row. It returns True only when a row
    ''' exists and both lookups succeed.
    ''' </summary>
    Public Function GetSymbolDetailsByDrawingName(ByVal strDatabasePath As String, ByVal strDrawingName As String, ByRef strPath As String, _
                    ByRef strSymbolType As String, ByRef strCompType As String, ByRef strMsg As String) As Boolean


        Dim oConn As String = strDatabasePath
        Dim oSymbolData As New TalvaBex.SymbolLibraryData(oConn)
        Dim oSymbolInfo As DataTable
        ' This query is outside the Try/Catch below, so an exception from it reaches the caller. The data
        ' object is disposed right after the query, and only the returned table is used.
        Try
            oSymbolInfo = oSymbolData.GetSymbolDetailsByDrawingName(strDrawingName)
        Finally
            If oSymbolData IsNot Nothing Then
                oSymbolData.Dispose()
                oSymbolData = Nothing
            End If
        End Try

        Dim oHyDrawGenData As New TalvaBex.HyDrawGenData
        Dim oComponentData As New TalvaBex.ComponentData
        Try
            ' Returns on the first row, so later matches are ignored. With zero rows it returns
            ' False and the ByRef outputs keep the caller's values.
            For i As Integer = 0 To oSymbolInfo.Rows.Count - 1
                strPath = oSymbolInfo.Rows(i)("Path")
                strSymbolType = oHyDrawGenData.GetApplicationName(oSymbolInfo.Rows(i)("ApplicationID"))
                strCompType = oComponentData.GetCompTypeFromCompTypeID(oSymbolInfo.Rows(i)("ComponentTypeID"))
                Return True
            Next
            Return False
        Catch ex As Exception
            Return False
        Finally
            If oComponentData IsNot Nothing Then
                oComponentData.Dispose()
                oComponentData = Nothing
            End If
            If oHyDrawGenData IsNot Nothing Then
                oHyDrawGenData.Dispose()
                oHyDrawGenData = Nothing
            End If
            'Dispose the datatable
            oSymbolInfo = Nothing
        End Try



    End Function
End Class
