Public Class CLibraryList

    ''' <summary>
    ''' Nine parallel arrays that RedimArrays keeps the same length (mvarCount + 1). The nth row of
    ''' the library table is stored at index n, and index 0 stays unfilled. The flag arrays hold
    ''' CStr of a Boolean, "True" or "False", and the getters turn these back into Boolean.
    ''' </summary>
    Dim mvarLibraryId() As String
    Dim mvarLibraryName() As String
    Dim mvarDatabaseName() As String
    Dim mvarDatabasePath() As String
    Dim mvarSymbolLibraryPath() As String
    Dim mvarIsUserData() As String
    Dim mvarIsDefaultData() As String
    Dim mvarParentLibraryID() As String
    Dim mvarCount As Short
    Dim mvarIsSubSystem() As String

    ''' <summary>
    ''' Runs once from the constructor and appends one entry per row of the library details table,
    ''' in row order. A new instance therefore already holds every library.
    ''' </summary>
    Private Sub GetLibraryData()
        Dim strLibraryName As String = String.Empty
        Dim strDatabaseName As String
        Dim strDatabasePath As String
        Dim strSymbolLibraryPath As String
        Dim strLibraryID As String
        Dim strLibraryPath As String = String.Empty
        Dim strParentLibraryID As String
        Dim blnIsUserData As Boolean
        Dim blnIsDefaultData As Boolean
        Dim blnIsSubSystem As Boolean
        Dim oHyDrawLibData As New TalvaBex.HyDrawGenData
        Dim oLibraryList As DataTable
        ' The table is fetched before the data object is disposed, and the loop below reads only
        ' the returned DataTable.
        oLibraryList = oHyDrawLibData.GetLibraryDetailsList()
        If oHyDrawLibData IsNot Nothing Then
            oHyDrawLibData.Dispose()
            oHyDrawLibData = Nothing
        End If
        Dim strParentLibID As String = String.Empty
        For i As Integer = 0 To oLibraryList.Rows.Count - 1
            strLibraryID = CStr(oLibraryList.Rows(i)("ID"))
            strLibraryName = CStr(oLibraryList.Rows(i)("LibraryName"))
            strDatabaseName = CStr(oLibraryList.Rows(i)("DatabaseName"))
            ' Joins the prefix, "\", the row's SymbolLibraryPath column and "\Symbols". This value
            ' goes into mvarSymbolLibraryPath.
            strDatabasePath = strLibraryPath + "\" & oLibraryList.Rows(i)("SymbolLibraryPath") & "\Symbols"
            blnIsUserData = CBool(oLibraryList.Rows(i)("IsUserData"))
            blnIsDefaultData = CBool(oLibraryList.Rows(i)("IsDefaultData"))
            ' When the table has no IsSubSystem column, blnIsSubSystem is never assigned, so every
            ' entry stores "False".
            If oLibraryList.Columns.Contains("IsSubSystem") Then
                blnIsSubSystem = CBool(oLibraryList.Rows(i)("IsSubSystem"))
            End If
            Try
                ' A DBNull parent ID becomes an empty string through ToString. Trim makes a value
                ' of only spaces empty as well, which isChildLibrary treats as having no parent.
                strParentLibID = oLibraryList.Rows(i)("ParentLibraryID").ToString.Trim
            Catch ex As Exception

            End Try
            ' Builds prefix\LibraryName\MenuData\DatabaseName. This is stored in mvarDatabasePath,
            ' so GetDataBasePath returns the MenuData path.
            strSymbolLibraryPath = strLibraryPath + "\" + strLibraryName + "\MenuData\" + strDatabaseName
            ' Must run before the assignments below, because it creates the slot at the new
            ' mvarCount index.
            RedimArrays()
            'Now set the value in array.
            mvarLibraryId(mvarCount) = strLibraryID
            mvarLibraryName(mvarCount) = strLibraryName
            mvarDatabaseName(mvarCount) = strDatabaseName
            mvarDatabasePath(mvarCount) = strSymbolLibraryPath
            mvarSymbolLibraryPath(mvarCount) = strDatabasePath
            mvarIsUserData(mvarCount) = CStr(blnIsUserData)
            mvarIsDefaultData(mvarCount) = CStr(blnIsDefaultData)
            mvarParentLibraryID(mvarCount) = strParentLibID
            mvarIsSubSystem(mvarCount) = CStr(blnIsSubSystem)
        Next
        'Dispose the datatable which is used to get the library data
        oLibraryList = Nothing
    End Sub
    ''' <summary>
    ''' Increments the count and then grows all nine arrays by one slot. Any array left out here
    ''' would make its assignment in GetLibraryData go out of range.
    ''' </summary>
    Private Sub RedimArrays()
        mvarCount = mvarCount + 1
        ReDim Preserve mvarLibraryId(mvarCount)
        ReDim Preserve mvarLibraryName(mvarCount)
        ReDim Preserve mvarDatabaseName(mvarCount)
        ReDim Preserve mvarDatabasePath(mvarCount)
        ReDim Preserve mvarSymbolLibraryPath(mvarCount)
        ReDim Preserve mvarIsUserData(mvarCount)
        ReDim Preserve mvarIsDefaultData(mvarCount)
        ReDim Preserve mvarParentLibraryID(mvarCount)
        ReDim Preserve mvarIsSubSystem(mvarCount)

    End Sub
    ''' <summary>
    ''' Allocates the empty slot 0 in every array and then loads the data. Creating the object
    ''' therefore queries the data interface.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCount = 0
        ReDim mvarLibraryId(mvarCount)
        ReDim mvarLibraryName(mvarCount)
        ReDim mvarDatabaseName(mvarCount)
        ReDim mvarDatabasePath(mvarCount)
        ReDim mvarSymbolLibraryPath(mvarCount)
        ReDim mvarIsUserData(mvarCount)
        ReDim mvarIsDefaultData(mvarCount)
        ReDim Preserve mvarParentLibraryID(mvarCount)
        ReDim mvarIsSubSystem(mvarCount)
        GetLibraryData()
    End Sub

    Sub New()
        Class_Initialize_Renamed()
    End Sub

    Function getCount() As Short
        getCount = mvarCount
    End Function

    Function GetLibraryID(ByVal Index As Short) As String
        GetLibraryID = mvarLibraryId(Index)
    End Function

    Function GetLibraryName(ByVal Index As Short) As String
        GetLibraryName = mvarLibraryName(Index)
    End Function

    Function GetDataBaseName(ByVal Index As Short) As String
        GetDataBaseName = mvarDatabaseName(Index)
    End Function

    Function GetDataBasePath(ByVal Index As Short) As String
        GetDataBasePath = mvarDatabasePath(Index)
    End Function

    Function GetSymbolLibraryPath(ByVal Index As Short) As String
        GetSymbolLibraryPath = mvarSymbolLibraryPath(Index)
    End Function

    Function GetIsUserData(ByVal Index As Short) As Boolean
        GetIsUserData = mvarIsUserData(Index)
    End Function

    Function GetIsDefaultData(ByVal Index As Short) As Boolean
        GetIsDefaultData = mvarIsDefaultData(Index)
    End Function

    ''' <summary>
    ''' True for any non-empty stored parent ID. A library whose ParentLibraryID was DBNull or blank
    ''' counts as top-level.
    ''' </summary>
    Function isChildLibrary(ByVal Index As Short) As Boolean
        If mvarParentLibraryID(Index) <> String.Empty Then
            isChildLibrary = True
        Else
            isChildLibrary = False
        End If
    End Function

    Function IsSubSystem(ByVal Index As Short) As Boolean
        IsSubSystem = mvarIsSubSystem(Index)
    End Function
End Class
