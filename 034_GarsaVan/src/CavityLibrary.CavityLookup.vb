Imports System.Data.OleDb
Imports PrideLia
Partial Public Class CavityLibrary
    Inherits System.IO.IOException


    ''' <summary>
    ''' This takes two lookups. The LibraryNameIndex row for the library names the table that holds
    ''' its cavities, and that table is then searched by cavity name. Both inputs are trimmed first.
    ''' The method returns True only when a cavity row is found, so an unknown library also gives
    ''' False instead of an error.
    ''' </summary>
    Public Function IsCavityExists(ByVal LibName As String, ByVal CavName As String) As Boolean
        ' OleDb binds "?" placeholders by position in the order parameters are added. The
        ' "@LibraryName" name is only a label.
        Dim oDataAdaptor As New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oDataAdaptor.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))
        Dim oDataSet As New DataSet
        oDataAdaptor.Fill(oDataSet)
        Dim oDataRow As DataRow = Nothing
        ' When the library is missing, this branch is skipped and oDataRow stays Nothing, which
        ' leads to False below.
        If oDataSet.Tables(0).Rows.Count > 0 Then
            Dim CavityTableName As String = CType(oDataSet.Tables(0).Rows(0).Item("CavityDataTableName"), String)
            ' A table name cannot be bound as a parameter, so the name read from the index is put
            ' into the SQL text. Only the cavity name is bound.
            Dim sSELECTSQL As String = "Select * from " & Trim(CavityTableName) & " where CavityName = ?"
            oDataSet.Dispose()
            oDataAdaptor.Dispose()
            oDataSet = Nothing
            oDataAdaptor = Nothing
            oDataSet = New DataSet
            oDataAdaptor = New OleDb.OleDbDataAdapter(sSELECTSQL, oDatabaseconn)
            oDataAdaptor.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
            oDataAdaptor.Fill(oDataSet)
            Try
                ' Rows(0) throws when no cavity matched. The empty Catch turns that into oDataRow
                ' staying Nothing.
                oDataRow = oDataSet.Tables(0).Rows(0)
            Catch ex As Exception

            End Try
        End If
        ' This runs on both paths. When the library was not found, these are still the objects
        ' from the first query.
        oDataAdaptor.Dispose()
        oDataSet.Dispose()
        oDataAdaptor = Nothing
        oDataSet = Nothing
        If oDataRow Is Nothing Then Return False
        Return True
    End Function
    ''' <summary>
    ''' The method loads one cavity and its footprint children. Unlike IsCavityExists, it assumes
    ''' the library is listed: an unknown LibName makes Rows(0) below throw. It returns Nothing when
    ''' the cavity is absent. Otherwise it returns the parent, filled by copyData with the flag
    ''' False, and rebuilds collFootprint with one element per joined footprint row, each filled by
    ''' copyData with the flag True.
    ''' </summary>
    Public Function GetSelectedCavity(ByVal LibName As String, ByVal CavName As String, ByRef collFootprint() As Cavity) As Cavity
        Dim oDataAdaptor As New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oDataAdaptor.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))
        Dim oDataSet As New DataSet
        oDataAdaptor.Fill(oDataSet)
        ' Both table names come from the same LibraryNameIndex row, so the cavity and footprint
        ' tables always belong to one library.
        Dim CavityTableName As String = CType(oDataSet.Tables(0).Rows(0).Item("CavityDataTableName"), String)
        Dim FootprintTableName As String = CType(oDataSet.Tables(0).Rows(0).Item("FootprintDataTableName"), String)
        oDataSet.Dispose()
        oDataAdaptor.Dispose()
        oDataSet = Nothing
        oDataAdaptor = Nothing
        Dim sSELECTSQL As String = "Select * from " & Trim(CavityTableName) & " where CavityName = ?"
        Dim oCavityDatarow As DataRow
        oDataSet = New DataSet
        oDataAdaptor = New OleDb.OleDbDataAdapter(sSELECTSQL, oDatabaseconn)
        oDataAdaptor.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
        oDataAdaptor.Fill(oDataSet)
        Dim tempCavity As New Cavity
        Try
            oCavityDatarow = oDataSet.Tables(0).Rows(0)
        Catch ex As Exception
        End Try

        ' On this path collFootprint is not touched, so the caller still sees whatever array it
        ' passed in.
        If oCavityDatarow Is Nothing Then
            GetSelectedCavity = Nothing
        Else
            ' The parent row is copied with the flag False. The child rows below are copied with
            ' True.
            copyData(oCavityDatarow, tempCavity, False)
            GetSelectedCavity = tempCavity

            Dim iTypeNotation As String
            iTypeNotation = CType(oCavityDatarow("CavityIndex"), String)

            ' The join returns every footprint column plus four columns of the parent, limited to
            ' children of the named cavity. The sort decides the array order: children with
            ' CavityType "A" come before "B", and equal types are ordered by PortApplicationName.
            sSELECTSQL = "SELECT " & Trim(FootprintTableName) & ".*, " & Trim(CavityTableName) & ".CavityName, " & Trim(CavityTableName) & ".IsSunCavity, " & Trim(CavityTableName) & ".FootPrintOEMName, " & Trim(CavityTableName) _
                        & ".IsFootPrint FROM " & Trim(CavityTableName) & " INNER JOIN " & Trim(FootprintTableName) & " ON " & Trim(CavityTableName) & _
                        ".CavityIndex = " & Trim(FootprintTableName) & ".CavityIndex WHERE " & Trim(CavityTableName) & ".CavityName=?" _
            & " order by " & Trim(FootprintTableName) & ".CavityType, " & Trim(FootprintTableName) & ".PortApplicationName;"

            oDataSet = Nothing
            oDataAdaptor = Nothing
            oDataSet = New DataSet
            oDataAdaptor = New OleDb.OleDbDataAdapter(sSELECTSQL, oDatabaseconn)
            oDataAdaptor.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
            oDataAdaptor.Fill(oDataSet)

            Dim iRowCtr As Integer = 0
            Dim oFootprintTable As DataTable
            Dim oFootprintDataRow As DataRow
            ' Fill creates one table for this SELECT, and the loop copies every row of every table
            ' it holds.
            For Each oFootprintTable In oDataSet.Tables
                For Each oFootprintDataRow In oFootprintTable.Rows
                    ' The array grows by one element per row, starting again from index 0. If a
                    ' caller passes 5 elements and 2 rows come back, ReDim to (0) keeps only
                    ' element 0, and the final length is 2. If no rows come back, the passed array
                    ' is left as it was.
                    ReDim Preserve collFootprint(iRowCtr)
                    collFootprint(iRowCtr) = New Cavity
                    copyData(oFootprintDataRow, collFootprint(iRowCtr), True)
                    iRowCtr = iRowCtr + 1
                Next
            Next
        End If

        ' Only the last data set and adapter are disposed here. They are the ones from the child
        ' query, or from the cavity query when nothing was found.
        oDataSet.Dispose()
        oDataAdaptor.Dispose()
        oDataSet = Nothing
        oDataAdaptor = Nothing

    End Function

    ''' <summary>
    ''' The flow matches GetSelectedCavity. The parent is still copied with copyData, but the
    ''' children go through copyDataV2, which also receives IsCallFromMLM (False when omitted).
    ''' </summary>
    Public Function GetSelectedCavityV2(ByVal LibName As String, ByVal CavName As String, ByRef collFootprint() As Cavity, Optional ByVal IsCallFromMLM As Boolean = False) As Cavity
        Dim oDataAdaptor As New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oDataAdaptor.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))
        Dim oDataSet As New DataSet
        oDataAdaptor.Fill(oDataSet)
        Dim CavityTableName As String = CType(oDataSet.Tables(0).Rows(0).Item("CavityDataTableName"), String)
        Dim FootprintTableName As String = CType(oDataSet.Tables(0).Rows(0).Item("FootprintDataTableName"), String)
        oDataSet.Dispose()
        oDataAdaptor.Dispose()
        oDataSet = Nothing
        oDataAdaptor = Nothing
        Dim sSELECTSQL As String = "Select * from " & Trim(CavityTableName) & " where CavityName = ?"
        Dim oCavityDatarow As DataRow
        oDataSet = New DataSet
        oDataAdaptor = New OleDb.OleDbDataAdapter(sSELECTSQL, oDatabaseconn)
        oDataAdaptor.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
        oDataAdaptor.Fill(oDataSet)
        Dim tempCavity As New Cavity
        Try
            oCavityDatarow = oDataSet.Tables(0).Rows(0)
        Catch ex As Exception
        End Try

        ' A missing cavity returns Nothing and leaves collFootprint as the caller passed it.
        If oCavityDatarow Is Nothing Then
            GetSelectedCavityV2 = Nothing
        Else
            copyData(oCavityDatarow, tempCavity, False)
            GetSelectedCavityV2 = tempCavity

            Dim iTypeNotation As String
            iTypeNotation = CType(oCavityDatarow("CavityIndex"), String)

            ' This is the same join and ordering as in GetSelectedCavity, so child order is
            ' CavityType, then PortApplicationName.
            sSELECTSQL = "SELECT " & Trim(FootprintTableName) & ".*, " & Trim(CavityTableName) & ".CavityName, " & Trim(CavityTableName) & ".IsSunCavity, " & Trim(CavityTableName) & ".FootPrintOEMName, " & Trim(CavityTableName) _
                        & ".IsFootPrint FROM " & Trim(CavityTableName) & " INNER JOIN " & Trim(FootprintTableName) & " ON " & Trim(CavityTableName) & _
                        ".CavityIndex = " & Trim(FootprintTableName) & ".CavityIndex WHERE " & Trim(CavityTableName) & ".CavityName=?" _
            & " order by " & Trim(FootprintTableName) & ".CavityType, " & Trim(FootprintTableName) & ".PortApplicationName;"

            oDataSet = Nothing
            oDataAdaptor = Nothing
            oDataSet = New DataSet
            oDataAdaptor = New OleDb.OleDbDataAdapter(sSELECTSQL, oDatabaseconn)
            oDataAdaptor.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
            oDataAdaptor.Fill(oDataSet)

            Dim iRowCtr As Integer = 0
            Dim oFootprintTable As DataTable
            Dim oFootprintDataRow As DataRow
            For Each oFootprintTable In oDataSet.Tables
                For Each oFootprintDataRow In oFootprintTable.Rows
                    ' The array is resized row by row from index 0, so its final length equals the
                    ' child row count whenever at least one row is returned.
                    ReDim Preserve collFootprint(iRowCtr)
                    collFootprint(iRowCtr) = New Cavity
                    ' IsCallFromMLM reaches only the child copies, not the parent copy above.
                    copyDataV2(oFootprintDataRow, collFootprint(iRowCtr), True, IsCallFromMLM)
                    iRowCtr = iRowCtr + 1
                Next
            Next
        End If

        oDataSet.Dispose()
        oDataAdaptor.Dispose()
        oDataSet = Nothing
        oDataAdaptor = Nothing

    End Function
    ''' <summary>
    ''' Each of the two table names is fetched by its own scalar query instead of a DataSet. The
    ''' cavity row is read through a data reader. Children are queried only when the loaded cavity
    ''' has IsFootPrint set, so for a plain cavity collFootprint is never touched.
    ''' </summary>
    Public Function GetSelectedCavityV3(ByVal LibName As String, ByVal CavName As String, ByRef collFootprint() As Cavity, Optional ByVal IsCallFromMLM As Boolean = False) As Cavity
        Dim oCommand As OleDbCommand
        Dim oDataTable As DataTable
        Dim rCTInEx As OleDbDataReader
        Dim oDataAdaptor As OleDbDataAdapter
        Dim oDataSet As New DataSet
        ' Here LibName goes into the SQL as a literal, and each single quote is doubled to keep
        ' the literal closed: O'Neil becomes 'O''Neil'. Unlike the other methods, LibName is not
        ' trimmed.
        Dim strSelectSQL = "Select CavityDataTableName from LibraryNameIndex where LibraryName = '" & Replace(LibName, "'", "''") & "'"
        Dim CavityTableName As String = GetStringValueUsingCommandExecuteScalar(strSelectSQL)

        strSelectSQL = "Select FootprintDataTableName from LibraryNameIndex where LibraryName = '" & Replace(LibName, "'", "''") & "'"

        Dim FootprintTableName As String = GetStringValueUsingCommandExecuteScalar(strSelectSQL)
        strSelectSQL = "Select * from " & Trim(CavityTableName) & " where CavityName = ?"

        oCommand = New OleDbCommand(strSelectSQL, oDatabaseconn)
        oCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
        ' ExecuteReader needs the connection to be open already. DataAdapter.Fill, used elsewhere,
        ' opens a closed connection itself and closes it again.
        rCTInEx = oCommand.ExecuteReader
        oDataTable = New DataTable
        ' Load reads every row from the reader into the table, so Rows(0) below is the first
        ' matching cavity.
        oDataTable.Load(rCTInEx)
        Dim oCavityDatarow As DataRow
        Dim tempCavity As New Cavity
        Try
            oCavityDatarow = oDataTable.Rows(0)
        Catch ex As Exception
        End Try

        ' When no cavity matched, the method leaves with Nothing before the footprint query runs.
        If oCavityDatarow Is Nothing Then
            GetSelectedCavityV3 = Nothing
            Try
                oDataSet = Nothing
                oDataAdaptor = Nothing
            Catch ex As Exception

            End Try

            Exit Function
        Else
            copyData(oCavityDatarow, tempCavity, False)
            oDataSet = Nothing
            oDataAdaptor = Nothing
            ' A cavity whose IsFootPrint is False has no children to load, so it is returned at
            ' once.
            If tempCavity.IsFootPrint = False Then Return tempCavity
            GetSelectedCavityV3 = tempCavity
        End If

        ' This is the same parent–footprint join used by the earlier loaders, ordered by
        ' CavityType and then PortApplicationName.
        strSelectSQL = "SELECT " & Trim(FootprintTableName) & ".*, " & Trim(CavityTableName) & ".CavityName, " & Trim(CavityTableName) & ".IsSunCavity, " & Trim(CavityTableName) & ".FootPrintOEMName, " & Trim(CavityTableName) _
                    & ".IsFootPrint FROM " & Trim(CavityTableName) & " INNER JOIN " & Trim(FootprintTableName) & " ON " & Trim(CavityTableName) & _
                    ".CavityIndex = " & Trim(FootprintTableName) & ".CavityIndex WHERE " & Trim(CavityTableName) & ".CavityName=?" _
        & " order by " & Trim(FootprintTableName) & ".CavityType, " & Trim(FootprintTableName) & ".PortApplicationName;"


        oDataSet = New DataSet
        oDataAdaptor = New OleDb.OleDbDataAdapter(strSelectSQL, oDatabaseconn)
        oDataAdaptor.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
        oDataAdaptor.Fill(oDataSet)

        Dim iRowCtr As Integer = 0
        Dim oFootprintTable As DataTable
        Dim oFootprintDataRow As DataRow
        For Each oFootprintTable In oDataSet.Tables
            For Each oFootprintDataRow In oFootprintTable.Rows
                ' Index 0 starts the resize, so any extra elements in the caller's array are
                ' dropped once a row arrives.
                ReDim Preserve collFootprint(iRowCtr)
                collFootprint(iRowCtr) = New Cavity
                copyDataV2(oFootprintDataRow, collFootprint(iRowCtr), True, IsCallFromMLM)
                iRowCtr = iRowCtr + 1
            Next
        Next
        oDataSet.Dispose()
        oDataAdaptor.Dispose()
        oDataSet = Nothing
        oDataAdaptor = Nothing
    End Function

    ''' <summary>
    ''' The steps and edge cases match GetSelectedCavity. The only difference is that the parent and
    ''' each child are filled with copyNameAndType, using the same False/True flag split, instead of
    ''' copyData.
    ''' </summary>
    Public Function GetFootprintChildCavitiesNameAndTypes(ByVal LibName As String, ByVal CavName As String, ByRef collFootprint() As Cavity) As Cavity
        Dim oDataAdaptor As New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oDataAdaptor.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))
        Dim oDataSet As New DataSet
        oDataAdaptor.Fill(oDataSet)
        Dim CavityTableName As String = CType(oDataSet.Tables(0).Rows(0).Item("CavityDataTableName"), String)
        Dim FootprintTableName As String = CType(oDataSet.Tables(0).Rows(0).Item("FootprintDataTableName"), String)
        oDataSet.Dispose()
        oDataAdaptor.Dispose()
        oDataSet = Nothing
        oDataAdaptor = Nothing
        Dim sSELECTSQL As String = "Select * from " & Trim(CavityTableName) & " where CavityName = ?"
        Dim oCavityDatarow As DataRow
        oDataSet = New DataSet
        oDataAdaptor = New OleDb.OleDbDataAdapter(sSELECTSQL, oDatabaseconn)
        oDataAdaptor.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
        oDataAdaptor.Fill(oDataSet)
        Dim tempCavity As New Cavity
        Try
            oCavityDatarow = oDataSet.Tables(0).Rows(0)
        Catch ex As Exception
        End Try

        If oCavityDatarow Is Nothing Then
            GetFootprintChildCavitiesNameAndTypes = Nothing
        Else
            ' The parent is copied with the flag False, and the children in the loop with True.
            copyNameAndType(oCavityDatarow, tempCavity, False)
            GetFootprintChildCavitiesNameAndTypes = tempCavity

            Dim iTypeNotation As String
            iTypeNotation = CType(oCavityDatarow("CavityIndex"), String)

            sSELECTSQL = "SELECT " & Trim(FootprintTableName) & ".*, " & Trim(CavityTableName) & ".CavityName, " & Trim(CavityTableName) & ".IsSunCavity, " & Trim(CavityTableName) & ".FootPrintOEMName, " & Trim(CavityTableName) _
                        & ".IsFootPrint FROM " & Trim(CavityTableName) & " INNER JOIN " & Trim(FootprintTableName) & " ON " & Trim(CavityTableName) & _
                        ".CavityIndex = " & Trim(FootprintTableName) & ".CavityIndex WHERE " & Trim(CavityTableName) & ".CavityName=?" _
            & " order by " & Trim(FootprintTableName) & ".CavityType, " & Trim(FootprintTableName) & ".PortApplicationName;"

            oDataSet = Nothing
            oDataAdaptor = Nothing
            oDataSet = New DataSet
            oDataAdaptor = New OleDb.OleDbDataAdapter(sSELECTSQL, oDatabaseconn)
            oDataAdaptor.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
            oDataAdaptor.Fill(oDataSet)

            Dim iRowCtr As Integer = 0
            Dim oFootprintTable As DataTable
            Dim oFootprintDataRow As DataRow
            For Each oFootprintTable In oDataSet.Tables
                For Each oFootprintDataRow In oFootprintTable.Rows
                    ' The array is resized per row starting from index 0. With no child rows, the
                    ' passed array remains unchanged.
                    ReDim Preserve collFootprint(iRowCtr)
                    collFootprint(iRowCtr) = New Cavity
                    copyNameAndType(oFootprintDataRow, collFootprint(iRowCtr), True)
                    iRowCtr = iRowCtr + 1
                Next
            Next
        End If

        oDataSet.Dispose()
        oDataAdaptor.Dispose()
        oDataSet = Nothing
        oDataAdaptor = Nothing

    End Function
    ''' <summary>
    ''' This fills the caller's dictionary, mapping PortApplicationName to CavityType: first the
    ''' parent, then each footprint child. The dictionary must already exist. Dictionary.Add throws
    ''' on a duplicate key, so a child sharing a port name with the parent, with another child, or
    ''' with an existing entry stops the fill partway. Nothing is added when the cavity is not
    ''' found.
    ''' </summary>
    Public Sub GetFootprintChildCavitiesNameAndTypesOnly(ByVal LibName As String, ByVal CavName As String, ByRef collFootprint As Generic.Dictionary(Of String, String))
        Dim oDataAdaptor As New OleDb.OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oDataAdaptor.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))
        Dim oDataSet As New DataSet
        oDataAdaptor.Fill(oDataSet)
        Dim CavityTableName As String = CType(oDataSet.Tables(0).Rows(0).Item("CavityDataTableName"), String)
        Dim FootprintTableName As String = CType(oDataSet.Tables(0).Rows(0).Item("FootprintDataTableName"), String)
        oDataSet.Dispose()
        oDataAdaptor.Dispose()
        oDataSet = Nothing
        oDataAdaptor = Nothing
        ' Only the three columns needed for the dictionary and the child lookup are read.
        Dim sSELECTSQL As String = "Select PortApplicationName,CavityType,CavityIndex  from " & Trim(CavityTableName) & " where CavityName = ?"
        Dim oCavityDatarow As DataRow
        Dim iTypeNotation As String
        oDataSet = New DataSet
        oDataAdaptor = New OleDb.OleDbDataAdapter(sSELECTSQL, oDatabaseconn)
        oDataAdaptor.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
        oDataAdaptor.Fill(oDataSet)
        Dim tempCavity As New Cavity
        Try
            oCavityDatarow = oDataSet.Tables(0).Rows(0)
        Catch ex As Exception
        End Try

        ' When no cavity row matched, the dictionary is left exactly as passed.
        If (Not oCavityDatarow Is Nothing) Then
            collFootprint.Add(CType(oCavityDatarow("PortApplicationName"), String), CType(oCavityDatarow("CavityType"), String))
            iTypeNotation = CType(oCavityDatarow("CavityIndex"), String)
            ' Children are found by the parent's CavityIndex, written into the SQL text without
            ' quotes, instead of the CavityName join. There is no ORDER BY, so entries follow the
            ' order the provider returns rows.
            sSELECTSQL = "SELECT PortApplicationName,CavityType  FROM " & Trim(FootprintTableName) & " WHERE CavityIndex=" & Trim(iTypeNotation)
            oDataSet = Nothing
            oDataAdaptor = Nothing
            oDataSet = New DataSet
            oDataAdaptor = New OleDb.OleDbDataAdapter(sSELECTSQL, oDatabaseconn)
            oDataAdaptor.Fill(oDataSet)
            Dim iRowCtr As Integer = 0
            Dim oFootprintTable As DataTable
            Dim oFootprintDataRow As DataRow
            For Each oFootprintTable In oDataSet.Tables
                For Each oFootprintDataRow In oFootprintTable.Rows
                    ' Each child is added in the same PortApplicationName-to-CavityType form as
                    ' the parent entry above.
                    collFootprint.Add(CType(oFootprintDataRow("PortApplicationName"), String), CType(oFootprintDataRow("CavityType"), String))
                Next
            Next
        End If

        oDataSet.Dispose()
        oDataAdaptor.Dispose()
        oDataSet = Nothing
        oDataAdaptor = Nothing

    End Sub

    ''' <summary>
    ''' The value is parsed as a Double under the current culture, and the Double is then converted
    ''' back to text when it is assigned to the String result. For example, "3.50" becomes 3.5 and
    ''' then "3.5". A fraction containing "/", such as "1/2", is returned unchanged. Any text that
    ''' fails to parse is also returned unchanged through the Catch.
    ''' </summary>
    Private Function GetCultureDependentDoubleStringValue(ByVal value As Object) As String
        ' An empty value sets the result but does not return. It then fails Double.Parse, and the
        ' Catch returns the same empty string.
        If value.ToString = "" Then
            GetCultureDependentDoubleStringValue = CType(value, String)
        End If
        Try
            If (IsNumeric(value.ToString) = True) Then
                GetCultureDependentDoubleStringValue = Double.Parse(value.ToString)
            Else
                ' Text that IsNumeric rejects is parsed again only when it has no "/". Text such
                ' as "abc" throws there and falls back to the original in the Catch.
                If InStr(value.ToString, "/") = 0 Then
                    GetCultureDependentDoubleStringValue = Double.Parse(value.ToString)
                Else
                    GetCultureDependentDoubleStringValue = value
                End If
            End If
        Catch ex As Exception
            GetCultureDependentDoubleStringValue = CType(value, String)
        End Try

    End Function

    ''' <summary>
    ''' The envelope string is a ";"-separated list. The tokens "A" and "L", in either case, are
    ''' copied as they are, and every other token is reformatted as a number for the current
    ''' culture. A ";" follows each token, so "A;3.50;l" gives "A;3.5;l;". A trailing ";" in the
    ''' input yields an extra empty token, so "3.50;" gives "3.5;;".
    ''' </summary>
    Private Function ConvertCultureDependentEnvelopDimensionsValues(ByVal Env As String) As String
        Dim temp As String = ""
        Dim Store() As String
        Dim Ctr As Integer
        Try
            ' An empty input skips the loop and returns an empty string.
            If Env <> "" Then
                Store = Split(Env, ";")

                For Ctr = 0 To Store.Length - 1
                    ' GetValue returns Object, so ToString is used before the case-insensitive
                    ' comparison.
                    If (Store.GetValue(Ctr).ToString.ToUpper = "A") Or (Store.GetValue(Ctr).ToString.ToUpper = "L") Then
                        temp = temp & Store.GetValue(Ctr) & ";"
                    Else
                        temp = temp + GetCultureDependentDoubleStringValue(Store.GetValue(Ctr)) + ";"
                    End If

                Next
            End If
        Catch ex As Exception

        End Try
        ' If an exception occurs partway through, the empty Catch lets the tokens built so far be
        ' returned.
        Return temp
    End Function
End Class
