' Reads cavity definitions for named libraries from a database through the class's shared
' oDatabaseconn connection and returns them in caller-owned collections passed ByRef. Most lookups
' follow the same path: find the library's row in LibraryNameIndex to get its cavity table and
' footprint table names, select the cavity by trimmed name from that cavity table, then, for
' footprints, join the footprint table on CavityIndex to load the child rows. Table names come
' from the index data and are concatenated into the SQL, while user-supplied names are passed as
' positional ? parameters. Each stage builds its own adapter and DataSet and disposes or drops
' them before the next stage starts.
Imports VelviNex
Imports System.Data.OleDb
Partial Public Class CavityLibrary
    Inherits System.IO.IOException


    ''' <summary>
    ''' Appends to collCavity, without clearing it, one TempDataRow per plug-port cavity across
    ''' every library listed in LibraryNameIndex. Each entry carries the cavity name, its
    ''' IsFootPrint flag as text and the owning library's name.
    ''' </summary>
    Public Sub PopulateAllXPortCavities(ByRef collCavity As List(Of TempDataRow))
        Dim oLibraryNameIndexDataAdapter As OleDbDataAdapter = New OleDbDataAdapter("Select CavityDataTableName , LibraryName from LibraryNameIndex", oDatabaseconn)
        Dim oLibraryNameIndexdataSet As New DataSet
        oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexdataSet)
        Dim oCavityAdapter As OleDbDataAdapter
        Dim oCavityDataSet As New DataSet
        Dim sCavityTableName As String
        Dim dt As DataTable
        For Each dt In oLibraryNameIndexdataSet.Tables
            Dim dr As DataRow
            For Each dr In dt.Rows
                ' Column 0 is CavityDataTableName and column 1 is LibraryName because of the
                ' column order in the index query; dr(1) is read again when each TempDataRow is
                ' built.
                sCavityTableName = dr(0)
                ' A fresh DataSet per library is needed because Fill into the same DataSet would
                ' merge this library's rows into the previous library's table and add them again.
                oCavityDataSet = New DataSet
                ' The PlugPort filter literal depends on the back end: True when UseSqlConnection
                ' is False, and the bit value 1 otherwise. Both branches select the same columns
                ' in the same order.
                If Common_Data.UseSqlConnection = False Then
                    ' The table name is concatenated rather than parameterised because SQL
                    ' parameters can stand only for values, not identifiers.
                    oCavityAdapter = New OleDbDataAdapter("Select CavityName, PlugPort, CavityType, IsFootprint From " & sCavityTableName & " where PlugPort =  True order by CavityName", oDatabaseconn)
                Else

                    oCavityAdapter = New OleDbDataAdapter("Select CavityName, PlugPort, CavityType, IsFootprint From " & sCavityTableName & " where PlugPort =  " & 1 & " order by CavityName", oDatabaseconn)
                End If

                oCavityAdapter.Fill(oCavityDataSet)
                Dim dt1 As DataTable
                For Each dt1 In oCavityDataSet.Tables
                    Dim dr1 As DataRow
                    For Each dr1 In dt1.Rows
                        ' VB's Or does not short-circuit, so IsFootPrint is read and converted to
                        ' Boolean for every row, even when CavityType already matches. For
                        ' example, CavityType "port" with IsFootPrint False passes, because both
                        ' sides are upper-cased before comparison.
                        If dr1("CavityType").ToString().ToUpper() = "Port".ToUpper() Or dr1("IsFootPrint") Then

                            ' For example, cavity "C1" in a footprint row of library "LibA"
                            ' becomes TempDataRow("C1", "True", "LibA").
                            collCavity.Add(New TempDataRow(dr1("CavityName").ToString(), dr1("IsFootPrint").ToString(), dr(1)))
                        End If

                    Next

                Next

                ' Per-library objects are released here so that only one cavity adapter and
                ' DataSet are held at a time.
                oCavityDataSet.Dispose()
                oCavityAdapter.Dispose()
                oCavityAdapter = Nothing
                oCavityDataSet = Nothing
            Next
        Next
        oLibraryNameIndexdataSet.Dispose()
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataAdapter = Nothing
        oLibraryNameIndexdataSet = Nothing
    End Sub

    ''' <summary>
    ''' Fills collCavity with the plug-port cavities of one library. Each key is CavityName, and
    ''' each value is "FootPrint" for footprint rows or the CavityType text otherwise.
    ''' SortedDictionary.Add throws on a duplicate key, including a key the caller already put in
    ''' the dictionary.
    ''' </summary>
    Public Sub PopulateXportOnlyFromLibrary(ByVal LibraryName As String, ByRef collCavity As SortedDictionary(Of String, String))

        Dim oLibraryNameIndexDataAdapter As OleDbDataAdapter = New OleDbDataAdapter("Select CavityDataTableName from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        ' OleDb binds ? parameters by position, so the "@LibraryName" label is not used for
        ' matching. A Nothing library name is sent as an empty string.
        oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibraryName, String.Empty))
        Dim oLibraryNameIndexdataSet As New DataSet
        oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexdataSet)
        ' The first column of the first matching row is taken as the cavity table name, so the
        ' library must exist in LibraryNameIndex or Rows(0) raises.
        Dim sCavityTableName As String = oLibraryNameIndexdataSet.Tables(0).Rows(0)(0)
        oLibraryNameIndexdataSet.Dispose()
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataAdapter = Nothing
        oLibraryNameIndexdataSet = Nothing
        Dim oCavityDataSet As New DataSet

        If Common_Data.UseSqlConnection = False Then
            ' The index adapter variable is reused for the cavity query, with the same
            ' back-end-specific PlugPort literal as in PopulateAllXPortCavities.
            oLibraryNameIndexDataAdapter = New OleDbDataAdapter("Select CavityName, PlugPort, CavityType, IsFootprint From " & sCavityTableName & " where PlugPort =  True order by CavityName", oDatabaseconn)
        Else
            oLibraryNameIndexDataAdapter = New OleDbDataAdapter("Select CavityName, PlugPort, CavityType, IsFootprint From " & sCavityTableName & " where PlugPort =  " & 1 & " order by CavityName", oDatabaseconn)

        End If
        oLibraryNameIndexDataAdapter.Fill(oCavityDataSet)

        Dim dt1 As DataTable
        For Each dt1 In oCavityDataSet.Tables
            Dim dr1 As DataRow
            For Each dr1 In dt1.Rows
                If dr1("CavityType").ToString().ToUpper() = "Port".ToUpper() Or dr1("IsFootPrint") Then
                    ' Footprint rows take precedence over their type. For example, IsFootPrint
                    ' True with CavityType "Port" stores "FootPrint", while IsFootPrint False with
                    ' CavityType "Port" stores "Port".
                    If dr1("IsFootPrint") Then
                        collCavity.Add(dr1("CavityName").ToString, "FootPrint")
                    Else
                        collCavity.Add(dr1("CavityName").ToString, dr1("CavityType").ToString)
                    End If
                End If
            Next

        Next

        oCavityDataSet.Dispose()
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataAdapter = Nothing
        oCavityDataSet = Nothing
    End Sub
    ''' <summary>
    ''' Returns True only when the trimmed library name is found in LibraryNameIndex and its cavity
    ''' table holds a row with the trimmed cavity name. An unknown library returns False without
    ''' running the second query.
    ''' </summary>
    Public Function IsCavityExists(ByVal LibName As String, ByVal CavName As String) As Boolean
        Dim oLibraryNameIndexDataAdapter As OleDbDataAdapter = New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))
        Dim oLibraryNameIndexDataReader As New DataSet
        oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
        Dim vRetData As DataRow = Nothing
        If oLibraryNameIndexDataReader.Tables(0).Rows.Count > 0 Then
            ' Only the first matching index row is used if several rows share the library name.
            Dim sCavityTableName As String = oLibraryNameIndexDataReader.Tables(0).Rows(0)("CavityDataTableName")
            Dim strCmd = "Select * from " & Trim(sCavityTableName) & " where CavityName = ?"
            oLibraryNameIndexDataReader.Dispose()
            oLibraryNameIndexDataAdapter.Dispose()
            oLibraryNameIndexDataReader = Nothing
            oLibraryNameIndexDataAdapter = Nothing
            oLibraryNameIndexDataReader = New DataSet
            oLibraryNameIndexDataAdapter = New OleDbDataAdapter(strCmd, oDatabaseconn)
            oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
            oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
            ' An empty result raises at Rows(0); the handler swallows it and leaves vRetData
            ' Nothing, which turns into False below.
            Try
                vRetData = oLibraryNameIndexDataReader.Tables(0).Rows(0)
            Catch ex As Exception

            End Try
        End If
        ' These release whichever adapter and DataSet are current: the index ones when the library
        ' was not found, otherwise the cavity ones.
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataReader.Dispose()
        oLibraryNameIndexDataAdapter = Nothing
        oLibraryNameIndexDataReader = Nothing
        If vRetData Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the named cavity built by copyData, or Nothing when the library or cavity is not
    ''' found. For a footprint cavity it also resizes collFootprint to hold one Cavity per joined
    ''' footprint row.
    ''' </summary>
    Public Function GetSelectedCavity(ByVal LibName As String, ByVal CavName As String, ByRef collFootprint() As Cavity) As Cavity
        ' With On Error Resume Next, any runtime error skips to the next statement, which is what
        ' produces the Nothing results below.
        On Error Resume Next

        Dim oLibraryNameIndexDataAdapter As OleDbDataAdapter = New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))
        Dim oLibraryNameIndexDataReader As New DataSet
        oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
        Dim sCavityTableName As String = Nothing
        Dim sFootprintTableName As String

        ' Fill adds a result table even when no rows match, so an unknown library raises at
        ' Rows(0). The error is skipped, sCavityTableName stays Nothing, and the next check
        ' returns Nothing.
        If oLibraryNameIndexDataReader.Tables.Count > 0 Then
            sCavityTableName = oLibraryNameIndexDataReader.Tables(0).Rows(0)("CavityDataTableName")
            sFootprintTableName = oLibraryNameIndexDataReader.Tables(0).Rows(0)("FootprintDataTableName")
        End If
        If sCavityTableName Is Nothing Then
            oLibraryNameIndexDataReader.Dispose()
            oLibraryNameIndexDataAdapter.Dispose()
            oLibraryNameIndexDataReader = Nothing
            oLibraryNameIndexDataAdapter = Nothing
            Return Nothing
        End If
        oLibraryNameIndexDataReader.Dispose()
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataReader = Nothing
        oLibraryNameIndexDataAdapter = Nothing
        Dim sCmd As String = "Select * from " & Trim(sCavityTableName) & " where CavityName = ?"
        oLibraryNameIndexDataReader = New DataSet
        oLibraryNameIndexDataAdapter = New OleDbDataAdapter(sCmd, oDatabaseconn)
        oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))

        oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
        Dim vRetData As DataRow
        Dim oRetCavity As New Cavity

        If oLibraryNameIndexDataReader.Tables.Count > 0 Then
            ' When no cavity row matches, this assignment is skipped by the error handling and
            ' vRetData stays Nothing.
            vRetData = oLibraryNameIndexDataReader.Tables(0).Rows(0)
        End If

        If vRetData Is Nothing Then
            GetSelectedCavity = Nothing
        Else
            ' The main cavity is copied with the flag False, while the child rows below use True.
            copyData(vRetData, oRetCavity, False)
            GetSelectedCavity = oRetCavity

            ' Only footprint cavities go on to load their child rows; for other cavities
            ' collFootprint is left as the caller passed it.
            If GetSelectedCavity.IsFootPrint Then
                Dim nCavityIndex As String = vRetData("CavityIndex")
                ' Joins every footprint-table column with the parent's name and flag columns for
                ' the footprint rows whose CavityIndex matches the named cavity. The rows are
                ' ordered by CavityType, then by PortApplicationName.
                sCmd = "SELECT " & Trim(sFootprintTableName) & ".*, " & Trim(sCavityTableName) & ".CavityName, " _
                                        & Trim(sCavityTableName) & ".IsSunCavity, " & Trim(sCavityTableName) & ".FootPrintOEMName, " _
                                        & Trim(sCavityTableName) & ".IsFootPrint FROM " & Trim(sCavityTableName) _
                                        & " INNER JOIN " & Trim(sFootprintTableName) & " ON " & Trim(sCavityTableName) & ".CavityIndex = " & Trim(sFootprintTableName) & ".CavityIndex" _
                                        & " WHERE " & Trim(sCavityTableName) & ".CavityName=?" _
                                        & " order by " & Trim(sFootprintTableName) & ".CavityType, " & Trim(sFootprintTableName) & ".PortApplicationName;"
                oLibraryNameIndexDataReader = Nothing
                oLibraryNameIndexDataAdapter = Nothing
                oLibraryNameIndexDataReader = New DataSet
                oLibraryNameIndexDataAdapter = New OleDbDataAdapter(sCmd, oDatabaseconn)
                oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))

                oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
                Dim i As Integer = 0
                For Each dt As DataTable In oLibraryNameIndexDataReader.Tables
                    For Each dr As DataRow In dt.Rows
                        ' ReDim Preserve grows or shrinks the array to exactly i+1 elements. For
                        ' example, three joined rows leave collFootprint with indices 0 to 2, even
                        ' if the caller passed a longer array.
                        ReDim Preserve collFootprint(i)
                        collFootprint(i) = New Cavity()
                        copyData(dr, collFootprint(i), True)
                        i += 1
                    Next
                Next
            End If
        End If
        ' The result is already held in the function name, so this cleanup runs before the value
        ' is returned at End Function.
        oLibraryNameIndexDataReader.Dispose()
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataReader = Nothing
        oLibraryNameIndexDataAdapter = Nothing
    End Function

    ''' <summary>
    ''' Works like GetSelectedCavity, but without On Error Resume Next, so an unknown library raises
    ''' at Rows(0). It also runs the footprint join for every found cavity, and it passes
    ''' IsCallFromMLM through to copyDataV2 for each child row.
    ''' </summary>
    Public Function GetSelectedCavityV2(ByVal LibName As String, ByVal CavName As String, ByRef collFootprint() As Cavity, Optional ByVal IsCallFromMLM As Boolean = False) As Cavity

        Dim oLibraryNameIndexDataAdapter As OleDbDataAdapter = New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))
        Dim oLibraryNameIndexDataReader As New DataSet
        oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
        Dim sCavityTableName As String
        Dim sFootprintTableName As String
        sCavityTableName = oLibraryNameIndexDataReader.Tables(0).Rows(0)("CavityDataTableName")
        sFootprintTableName = oLibraryNameIndexDataReader.Tables(0).Rows(0)("FootprintDataTableName")
        oLibraryNameIndexDataReader.Dispose()
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataReader = Nothing
        oLibraryNameIndexDataAdapter = Nothing
        Dim sCmd As String = "Select * from " & Trim(sCavityTableName) & " where CavityName = ?"
        oLibraryNameIndexDataReader = New DataSet
        oLibraryNameIndexDataAdapter = New OleDbDataAdapter(sCmd, oDatabaseconn)
        oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))

        oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
        Dim vRetData As DataRow
        Dim oRetCavity As New Cavity
        ' A missing cavity row is swallowed here, leaving vRetData Nothing so the function returns
        ' Nothing.
        Try
            vRetData = oLibraryNameIndexDataReader.Tables(0).Rows(0)
        Catch ex As Exception

        End Try


        If vRetData Is Nothing Then
            GetSelectedCavityV2 = Nothing
        Else
            copyData(vRetData, oRetCavity, False)
            GetSelectedCavityV2 = oRetCavity

            Dim nCavityIndex As String = vRetData("CavityIndex")
            ' This is the same join as in GetSelectedCavity. For a cavity with no footprint rows
            ' it returns no rows, and collFootprint is left unchanged.
            sCmd = "SELECT " & Trim(sFootprintTableName) & ".*, " & Trim(sCavityTableName) & ".CavityName, " _
                            & Trim(sCavityTableName) & ".IsSunCavity, " & Trim(sCavityTableName) & ".FootPrintOEMName, " _
                            & Trim(sCavityTableName) & ".IsFootPrint FROM " & Trim(sCavityTableName) _
                            & " INNER JOIN " & Trim(sFootprintTableName) & " ON " & Trim(sCavityTableName) & ".CavityIndex = " & Trim(sFootprintTableName) & ".CavityIndex" _
                            & " WHERE " & Trim(sCavityTableName) & ".CavityName=?" _
                            & " order by " & Trim(sFootprintTableName) & ".CavityType, " & Trim(sFootprintTableName) & ".PortApplicationName;"
            oLibraryNameIndexDataReader = Nothing
            oLibraryNameIndexDataAdapter = Nothing
            oLibraryNameIndexDataReader = New DataSet
            oLibraryNameIndexDataAdapter = New OleDbDataAdapter(sCmd, oDatabaseconn)
            oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))

            oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
            Dim i As Integer = 0
            For Each dt As DataTable In oLibraryNameIndexDataReader.Tables
                For Each dr As DataRow In dt.Rows
                    ReDim Preserve collFootprint(i)
                    collFootprint(i) = New Cavity()
                    copyDataV2(dr, collFootprint(i), True, IsCallFromMLM)
                    i += 1
                Next
            Next

        End If
        oLibraryNameIndexDataReader.Dispose()
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataReader = Nothing
        oLibraryNameIndexDataAdapter = Nothing
    End Function

    ''' <summary>
    ''' Returns the named cavity, and for footprint cavities it also fills collFootprint through
    ''' copyDataV2. Non-footprint cavities return early, and Nothing is returned when no cavity row
    ''' matches.
    ''' </summary>
    Public Function GetSelectedCavityV3(ByVal LibName As String, ByVal CavName As String, ByRef collFootprint() As Cavity, Optional ByVal IsCallFromMLM As Boolean = False) As Cavity
        Dim oLibraryNameIndexDataReader As New DataSet
        Dim sCavityTableName As String
        Dim sFootprintTableName As String

        ' The library name is embedded as a quoted literal, with each apostrophe doubled so the
        ' literal stays intact; for example, A'B becomes 'A''B'.
        Dim sSQLCmmd As String = "Select CavityDataTableName from LibraryNameIndex where LibraryName = '" & Replace(LibName, "'", "''") & "'"
        sCavityTableName = GetStringValueUsingCommandExecuteScalar(sSQLCmmd)
        sSQLCmmd = "Select FootprintDataTableName from LibraryNameIndex where LibraryName = '" & Replace(LibName, "'", "''") & "'"
        sFootprintTableName = GetStringValueUsingCommandExecuteScalar(sSQLCmmd)

        Dim sCmd As String = "Select * from " & Trim(sCavityTableName) & " where CavityName = ?"
        Dim oSelectedCavityCommand As New OleDbCommand(sCmd, oDatabaseconn)
        oSelectedCavityCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
        Dim dr As OleDbDataReader
        ' Unlike DataAdapter.Fill, ExecuteReader does not open a closed connection, so
        ' oDatabaseconn must already be open when this runs.
        dr = oSelectedCavityCommand.ExecuteReader()
        Dim dtCavities As New DataTable
        dtCavities.Load(dr)

        Dim vRetData As DataRow
        Dim oRetCavity As New Cavity

        ' An empty table raises at Rows(0); the handler swallows it and leaves vRetData Nothing.
        Try
            vRetData = dtCavities.Rows(0)
        Catch ex As Exception

        End Try


        If vRetData Is Nothing Then
            GetSelectedCavityV3 = Nothing
            Try
                oLibraryNameIndexDataReader = Nothing

            Catch ex As Exception

            End Try

            Exit Function
        End If

        copyData(vRetData, oRetCavity, False)
        oLibraryNameIndexDataReader = Nothing

        ' A non-footprint cavity is returned here without running the join, and collFootprint is
        ' left as the caller passed it.
        If Not oRetCavity.IsFootPrint Then
            Return oRetCavity
        End If

        GetSelectedCavityV3 = oRetCavity

        sCmd = "SELECT " & Trim(sFootprintTableName) & ".*, " & Trim(sCavityTableName) & ".CavityName, " _
                        & Trim(sCavityTableName) & ".IsSunCavity, " & Trim(sCavityTableName) & ".FootPrintOEMName, " _
                        & Trim(sCavityTableName) & ".IsFootPrint FROM " & Trim(sCavityTableName) _
                        & " INNER JOIN " & Trim(sFootprintTableName) & " ON " & Trim(sCavityTableName) & ".CavityIndex = " & Trim(sFootprintTableName) & ".CavityIndex" _
                        & " WHERE " & Trim(sCavityTableName) & ".CavityName=?" _
                        & " order by " & Trim(sFootprintTableName) & ".CavityType, " & Trim(sFootprintTableName) & ".PortApplicationName;"
        oLibraryNameIndexDataReader = New DataSet
        Dim oLibraryNameIndexDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(sCmd, oDatabaseconn)
        oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
        oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
        Dim i As Integer = 0
        For Each dt As DataTable In oLibraryNameIndexDataReader.Tables
            For Each dr1 As DataRow In dt.Rows
                ' Each joined row extends the array by one element, so its final length equals the
                ' number of footprint rows.
                ReDim Preserve collFootprint(i)
                collFootprint(i) = New Cavity()
                copyDataV2(dr1, collFootprint(i), True, IsCallFromMLM)
                i += 1
            Next
        Next

        oLibraryNameIndexDataReader.Dispose()
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataReader = Nothing
        oLibraryNameIndexDataAdapter = Nothing

    End Function

    ''' <summary>
    ''' Follows the same path as GetSelectedCavityV2, but copies through copyNameAndType, for the
    ''' parent with False and for each child with True. The footprint join runs for every found
    ''' cavity, and an unknown library raises at Rows(0).
    ''' </summary>
    Public Function GetFootprintChildCavitiesNameAndTypes(ByVal LibName As String, ByVal CavName As String, ByRef collFootprint() As Cavity) As Cavity
        Dim oLibraryNameIndexDataAdapter As OleDbDataAdapter = New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))
        Dim oLibraryNameIndexDataReader As New DataSet
        oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
        Dim sCavityTableName As String
        Dim sFootprintTableName As String
        sCavityTableName = oLibraryNameIndexDataReader.Tables(0).Rows(0)("CavityDataTableName")
        sFootprintTableName = oLibraryNameIndexDataReader.Tables(0).Rows(0)("FootprintDataTableName")

        oLibraryNameIndexDataReader.Dispose()
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataReader = Nothing
        oLibraryNameIndexDataAdapter = Nothing
        Dim sCmd As String = "Select * from " & Trim(sCavityTableName) & " where CavityName = ?"
        oLibraryNameIndexDataReader = New DataSet
        oLibraryNameIndexDataAdapter = New OleDbDataAdapter(sCmd, oDatabaseconn)
        oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
        oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
        Dim vRetData As DataRow
        Dim oRetCavity As New Cavity
        Try
            ' A missing cavity row is swallowed, so the function returns Nothing and leaves
            ' collFootprint untouched.
            vRetData = oLibraryNameIndexDataReader.Tables(0).Rows(0)
        Catch ex As Exception

        End Try
        If vRetData Is Nothing Then
            GetFootprintChildCavitiesNameAndTypes = Nothing
        Else
            copyNameAndType(vRetData, oRetCavity, False)
            GetFootprintChildCavitiesNameAndTypes = oRetCavity

            Dim nCavityIndex As String = vRetData("CavityIndex")
            sCmd = "SELECT " & Trim(sFootprintTableName) & ".*, " & Trim(sCavityTableName) & ".CavityName, " _
                            & Trim(sCavityTableName) & ".IsSunCavity, " & Trim(sCavityTableName) & ".FootPrintOEMName, " _
                            & Trim(sCavityTableName) & ".IsFootPrint FROM " & Trim(sCavityTableName) _
                            & " INNER JOIN " & Trim(sFootprintTableName) & " ON " & Trim(sCavityTableName) & ".CavityIndex = " & Trim(sFootprintTableName) & ".CavityIndex" _
                            & " WHERE " & Trim(sCavityTableName) & ".CavityName=?" _
                            & " order by " & Trim(sFootprintTableName) & ".CavityType, " & Trim(sFootprintTableName) & ".PortApplicationName;"
            oLibraryNameIndexDataReader = Nothing
            oLibraryNameIndexDataAdapter = Nothing
            oLibraryNameIndexDataReader = New DataSet
            oLibraryNameIndexDataAdapter = New OleDbDataAdapter(sCmd, oDatabaseconn)
            oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
            oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
            Dim i As Integer = 0
            For Each dt As DataTable In oLibraryNameIndexDataReader.Tables
                For Each dr As DataRow In dt.Rows
                    ' collFootprint ends with one element per joined row, starting at index 0.
                    ReDim Preserve collFootprint(i)
                    collFootprint(i) = New Cavity()
                    copyNameAndType(dr, collFootprint(i), True)
                    i += 1
                Next
            Next
        End If
        oLibraryNameIndexDataReader.Dispose()
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataReader = Nothing
        oLibraryNameIndexDataAdapter = Nothing

    End Function

    ''' <summary>
    ''' Adds entries to collFootprint that map an index, as text, to a CavityType. The named cavity
    ''' is keyed by its CavityIndex, and each of its footprint rows is keyed by FootprintIndex.
    ''' Entries already in the dictionary are kept, so repeated calls do not throw.
    ''' </summary>
    Public Sub GetFootprintChildCavitiesNameAndTypesOnly(ByVal LibName As String, ByVal CavName As String, ByRef collFootprint As Dictionary(Of String, String))
        Dim oLibraryNameIndexDataAdapter As OleDbDataAdapter = New OleDbDataAdapter("Select * from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@LibraryName", Trim(LibName))
        Dim oLibraryNameIndexDataReader As New DataSet
        oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
        Dim sCavityTableName As String
        Dim sFootprintTableName As String
        Dim sCmd As String

        sCavityTableName = oLibraryNameIndexDataReader.Tables(0).Rows(0)("CavityDataTableName")
        sFootprintTableName = oLibraryNameIndexDataReader.Tables(0).Rows(0)("FootprintDataTableName")

        oLibraryNameIndexDataReader.Dispose()
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataReader = Nothing
        oLibraryNameIndexDataAdapter = Nothing

        ' Only the columns needed for the key and value are selected; PortApplicationName is
        ' fetched but not used below.
        sCmd = "Select PortApplicationName,CavityType,CavityIndex  from " & Trim(sCavityTableName) & " where CavityName = ?"

        oLibraryNameIndexDataReader = New DataSet
        oLibraryNameIndexDataAdapter = New OleDbDataAdapter(sCmd, oDatabaseconn)
        oLibraryNameIndexDataAdapter.SelectCommand.Parameters.AddWithValue("@CavityName", Trim(CavName))
        oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
        Dim vRetData As DataRow
        Dim oRetCavity As New Cavity
        Dim sMainCavityIndex As String
        Try
            vRetData = oLibraryNameIndexDataReader.Tables(0).Rows(0)
        Catch ex As Exception

        End Try
        If Not vRetData Is Nothing Then
            ' CavityType is stored through an implicit conversion to String. For example,
            ' CavityIndex 12 with type "Port" adds {"12": "Port"}.
            If Not (collFootprint.ContainsKey(vRetData("CavityIndex").ToString())) Then
                collFootprint.Add(vRetData("CavityIndex").ToString(), vRetData("CavityType"))
            End If
            sMainCavityIndex = vRetData("CavityIndex")
            ' The parent's CavityIndex is inserted unquoted, so the comparison is numeric rather
            ' than text.
            sCmd = "SELECT PortApplicationName,CavityType,FootprintIndex  FROM " & Trim(sFootprintTableName) _
                            & " WHERE CavityIndex=" & Trim(sMainCavityIndex)
            oLibraryNameIndexDataReader = Nothing
            oLibraryNameIndexDataAdapter = Nothing
            oLibraryNameIndexDataReader = New DataSet
            oLibraryNameIndexDataAdapter = New OleDbDataAdapter(sCmd, oDatabaseconn)
            oLibraryNameIndexDataAdapter.Fill(oLibraryNameIndexDataReader)
            For Each dt As DataTable In oLibraryNameIndexDataReader.Tables
                For Each dr As DataRow In dt.Rows
                    ' Footprint keys share the dictionary with the parent's CavityIndex key. For
                    ' example, a FootprintIndex of 12 would be skipped because "12" is already
                    ' present from the parent.
                    If Not collFootprint.ContainsKey(dr("FootprintIndex").ToString()) Then
                        collFootprint.Add(dr("FootprintIndex").ToString(), dr("CavityType"))
                    End If
                Next
            Next
        End If
        oLibraryNameIndexDataReader.Dispose()
        oLibraryNameIndexDataAdapter.Dispose()
        oLibraryNameIndexDataReader = Nothing
        oLibraryNameIndexDataAdapter = Nothing
    End Sub

    ''' <summary>
    ''' Returns value as a string, passing numeric text through
    ''' Common_Data.ConvertToCurrentDecimalSeperator, with Double.Parse as a fallback. Text
    ''' containing "/" comes back unchanged, and any other value that cannot be parsed comes back as
    ''' it was given.
    ''' </summary>
    Private Function GetCultureDependentDoubleStringValue(ByVal value) As String
        ' An empty value only sets the function's return variable here; execution continues.
        ' IsNumeric("") is False, and Double.Parse("") then raises, so the outer handler returns
        ' the empty value.
        If value.ToString() = "" Then
            GetCultureDependentDoubleStringValue = value

        End If
        Try
            If Not (IsNumeric(value.ToString())) Then
                ' Text that contains "/", such as "1/4", is returned as it is. Other non-numeric
                ' text, such as "abc", makes Double.Parse raise and is returned unchanged by the
                ' outer handler.
                If (InStr(value.ToString(), "/") = 0) Then
                    Return CStr(Double.Parse(value.ToString()))
                Else
                    Return value
                End If

            Else
                ' If the decimal-separator conversion raises, the value is parsed with the current
                ' culture and converted back to a string instead.
                Try
                    Return Common_Data.ConvertToCurrentDecimalSeperator(value.ToString())
                Catch ex As Exception
                    Return CStr(Double.Parse(value.ToString()))

                End Try


            End If
        Catch ex As Exception
            Return value
        End Try

    End Function

End Class
