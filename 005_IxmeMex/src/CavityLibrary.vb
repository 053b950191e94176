' Opens one OLE DB connection to a cavity tools library and reads library names and cavity lists
' from it into collections the caller passes in. Each constructor reads
' Common_Data.UseSqlConnection: when it is False it builds the path of an Inch or MM library file
' under the given folder, otherwise it uses the given string as the whole connection string. The
' opened connection in oDatabaseconn is shared by every query method, so a constructor must
' succeed before any query runs. Single-library queries first look up the library's cavity table
' name in LibraryNameIndex and then read that table; the "All" variants walk every
' LibraryNameIndex row and tag each result with its library name.
Imports System.IO
Imports System.Data.OleDb
Imports VelviNex

Partial Public Class CavityLibrary
    Inherits IOException


    ''' <summary>
    ''' Opened by every constructor and used by every query method; none of the methods here close
    ''' it, so it stays open for the object's lifetime.
    ''' </summary>
    Private oDatabaseconn As OleDbConnection
    Private ColumnField As ArrayList
    ''' <summary>
    ''' Holds the path argument exactly as passed, before the backslash and file name are appended;
    ''' in SQL mode it is the complete connection string.
    ''' </summary>
    Dim dbPath As String
    Dim dbUnit As String


    ''' <summary>
    ''' Constructs SqlDataConnection unconditionally, then opens either the Inch or MM library file
    ''' or the connection string in dbPath, depending on Common_Data.UseSqlConnection. Any failure
    ''' is shown in a message box and rethrown as a new FileNotFoundException that carries only the
    ''' original message.
    ''' </summary>
    Sub New(ByVal DataBasePath As String, ByVal strUnit As String)
        dbPath = DataBasePath
        dbUnit = strUnit


        ' The instance is kept only in a local, so only its construction matters here; that
        ' construction runs before Common_Data.UseSqlConnection is read below.
        Dim sqlDbConnection As SqlDataConnection = New SqlDataConnection(dbPath, dbUnit, False)
        Try
            If Common_Data.UseSqlConnection = False Then

                ' The file names are appended directly, so a trailing separator is needed: "Lib"
                ' becomes "Lib\" and then "Lib\InchVESTMDToolsLibrary" & DBExtension.
                If Not DataBasePath.EndsWith("\") Then
                    DataBasePath = DataBasePath & "\"
                End If

                ' Existence is checked only for the Inch file name, even when strUnit selects MM.
                ' If the Inch file with the current DBExtension is missing but an Inch ".mdb" file
                ' exists, DBExtension is switched to ".mdb" and is not restored afterwards.
                If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary" & DBExtension) Then
                    If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary.mdb") Then
                        ' This is thrown inside the Try, so the Catch below reports it and
                        ' rethrows a new FileNotFoundException with the same message.
                        Throw New FileNotFoundException("Cavity Library does not exist on specified path")
                    End If
                    DBExtension = ".mdb"
                End If

                ' Compares case-insensitively with "inch"; any other value, including "mm" or an
                ' empty string, selects the MM file. A Nothing strUnit raises
                ' NullReferenceException here, and the Catch converts it.
                If strUnit.ToLower = "Inch".ToLower Then
                    DataBasePath = DataBasePath & "InchVESTMDToolsLibrary" & DBExtension
                Else
                    DataBasePath = DataBasePath & "MMVESTMDToolsLibrary" & DBExtension
                End If

                oDatabaseconn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")
            Else
                ' In SQL mode, none of the folder, extension or unit handling applies.
                oDatabaseconn = New OleDbConnection(dbPath)
            End If
            ' Open sits inside the Try, so a provider or open failure is also reported as
            ' FileNotFoundException.
            oDatabaseconn.Open()
        Catch ex As Exception
            If Common_Data.UseSqlConnection = True Then
                MsgBox(ex.Message, , "VEST Database Utility")
            Else
                ' In file mode the message is the built file path, the unit and the error text run
                ' together without separators.
                MsgBox(DataBasePath & strUnit & ex.Message, , "VEST Database Utility")
            End If
            Throw New FileNotFoundException(ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Same as the first constructor, except that SqlDataConnection is constructed only when
    ''' UseLibraryMode is True; otherwise UseSqlConnection is set to False before the mode check.
    ''' Failures are rethrown without a message box.
    ''' </summary>
    Sub New(ByVal DataBasePath As String, ByVal strUnit As String, ByVal UseLibraryMode As Boolean) '--
        dbPath = DataBasePath
        dbUnit = strUnit


        If UseLibraryMode = True Then
            Dim sqlDbConnection As SqlDataConnection = New SqlDataConnection(dbPath, dbUnit, False)
        Else
            UseSqlConnection = False
        End If
        Try
            If Common_Data.UseSqlConnection = False Then

                If Not DataBasePath.EndsWith("\") Then
                    DataBasePath = DataBasePath & "\"
                End If

                If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary" & DBExtension) Then
                    If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary.mdb") Then
                        Throw New FileNotFoundException("Cavity Library does not exist on specified path")
                    End If
                    DBExtension = ".mdb"
                End If

                If strUnit.ToLower = "Inch".ToLower Then
                    DataBasePath = DataBasePath & "InchVESTMDToolsLibrary" & DBExtension
                Else
                    DataBasePath = DataBasePath & "MMVESTMDToolsLibrary" & DBExtension
                End If

                oDatabaseconn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")
            Else
                oDatabaseconn = New OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New FileNotFoundException(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same as the second constructor, but it passes UseDatabasePathFromParamter through to the
    ''' four-argument SqlDataConnection constructor.
    ''' </summary>
    Sub New(ByVal DataBasePath As String, ByVal strUnit As String, ByVal UseSQLLibraryMode As Boolean, ByVal UseDatabasePathFromParamter As Boolean) '--
        dbPath = DataBasePath
        dbUnit = strUnit
        If UseSQLLibraryMode = True Then
            Dim sqlDbConnection As SqlDataConnection = New SqlDataConnection(dbPath, dbUnit, UseDatabasePathFromParamter, False)
        Else
            UseSqlConnection = False
        End If

        Try
            If Common_Data.UseSqlConnection = False Then

                If Not DataBasePath.EndsWith("\") Then
                    DataBasePath = DataBasePath & "\"
                End If

                If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary" & DBExtension) Then
                    If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary.mdb") Then
                        Throw New FileNotFoundException("Cavity Library does not exist on specified path")
                    End If
                    DBExtension = ".mdb"
                End If

                If strUnit.ToLower = "Inch".ToLower Then
                    DataBasePath = DataBasePath & "InchVESTMDToolsLibrary" & DBExtension
                Else
                    DataBasePath = DataBasePath & "MMVESTMDToolsLibrary" & DBExtension
                End If

                oDatabaseconn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")
            Else
                oDatabaseconn = New OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New FileNotFoundException(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Resets collLibrary to a one-element array holding Nothing, then grows it by one for each
    ''' LibraryNameIndex row. An empty index table therefore leaves a length-1 array rather than an
    ''' empty one. With three rows, the indices are 0 to 2. There is no ORDER BY, so names keep the
    ''' order the provider returns.
    ''' </summary>
    Public Sub PopulateLibraryName(ByRef collLibrary As String())
        ReDim collLibrary(0)
        Dim i As Integer = 0
        Dim adapterLibrary As New OleDbDataAdapter("Select * From LibraryNameIndex", oDatabaseconn)
        Dim dsLibrary As New DataSet()
        adapterLibrary.Fill(dsLibrary)
        For Each tableLibrary As DataTable In dsLibrary.Tables
            For Each rowLibrary As DataRow In tableLibrary.Rows
                ReDim Preserve collLibrary(i)
                collLibrary(i) = rowLibrary.Item("LibraryName").ToString()

                i += 1
            Next rowLibrary
        Next tableLibrary
        ' Only the adapter is released; the shared connection stays open for later calls.
        adapterLibrary.Dispose()
        adapterLibrary = Nothing
        dsLibrary = Nothing
    End Sub

    ''' <summary>
    ''' Runs two queries: LibraryName is mapped to its table name, and then that table's CavityName
    ''' values are read in name order. collCavity is not reset first. When the table has no rows,
    ''' the caller's array is left untouched; otherwise the first ReDim Preserve resizes it and rows
    ''' overwrite from index 0, so older entries beyond the new length are dropped.
    ''' </summary>
    Public Sub PopulateCavityList(ByVal LibraryName As String, ByRef collCavity As String())
        Dim adapterTableName As New OleDbDataAdapter("Select CavityDataTableName from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        ' OLE DB binds parameters by position to the "?" marker, not by name; a Nothing
        ' LibraryName is sent as an empty string.
        adapterTableName.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibraryName, ""))
        Dim dsTableName As New DataSet()
        adapterTableName.Fill(dsTableName)
        ' When no index row matches, Rows(0) throws IndexOutOfRangeException. When several match,
        ' only the first is used. A DBNull table name fails the implicit conversion to String.
        Dim TableName As String = dsTableName.Tables(0).Rows(0)(0)
        dsTableName.Dispose()
        adapterTableName.Dispose()
        adapterTableName = Nothing
        dsTableName = Nothing


        dsTableName = New DataSet()
        ' The table name is an identifier and cannot be bound as a parameter, so it is
        ' concatenated into the SQL exactly as stored in LibraryNameIndex.
        adapterTableName = New OleDbDataAdapter("Select CavityName From " & TableName & " order by CavityName", oDatabaseconn)
        adapterTableName.Fill(dsTableName)
        Dim i As Integer = 0
        For Each tableCavity As DataTable In dsTableName.Tables
            For Each rowCavity As DataRow In tableCavity.Rows
                ReDim Preserve collCavity(i)
                collCavity(i) = rowCavity.Item("CavityName").ToString()
                i += 1
            Next rowCavity
        Next tableCavity
        dsTableName.Dispose()
        adapterTableName.Dispose()
        adapterTableName = Nothing
        dsTableName = Nothing
    End Sub
    ''' <summary>
    ''' Returns True when the library's table has at least one row with a non-null CavityType
    ''' outside the excluded types. For example, with types BH, BH and CV, ToExcludeBH=True and
    ''' ToExcludeDH=False give a count of 1, so the result is True. With both flags False, every row
    ''' with a non-null CavityType counts.
    ''' </summary>
    Public Function IfLibraryContainsCavityExceptBHAndDH(ByVal LibraryName As String, ByVal ToExcludeBH As Boolean, ByVal ToExcludeDH As Boolean) As Boolean
        Dim adapterTableName As New OleDbDataAdapter("Select CavityDataTableName from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        adapterTableName.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibraryName, ""))
        Dim dsTableName As New DataSet()
        adapterTableName.Fill(dsTableName)
        Dim TableName As String = dsTableName.Tables(0).Rows(0)(0)
        Dim strBH As String = "BH"
        Dim strDH As String = "DH"
        dsTableName.Dispose()
        adapterTableName.Dispose()
        dsTableName = Nothing

        Dim comm As OleDbCommand
        If ToExcludeBH = True And ToExcludeDH = False Then
            ' The SQL "<>" test also excludes rows whose CavityType is NULL, and Count(CavityType)
            ' skips NULLs.
            comm = New OleDbCommand("Select Count(CavityType) From " & TableName & " where CavityType <> '" & Trim(strBH) & "'", oDatabaseconn)
        ElseIf ToExcludeBH = False And ToExcludeDH = True Then
            comm = New OleDbCommand("Select Count(CavityType) From " & TableName & " where CavityType <> '" & Trim(strDH) & "'", oDatabaseconn)
        ElseIf ToExcludeBH = False And ToExcludeDH = False Then
            comm = New OleDbCommand("Select Count(CavityType) From " & TableName, oDatabaseconn)
        Else
            comm = New OleDbCommand("Select Count(CavityType) From " & TableName & " where CavityType <> '" & Trim(strBH) & "'AND CavityType <> '" & Trim(strDH) & "'", oDatabaseconn)
        End If

        ' ExecuteScalar returns the count; CInt converts it before the comparison with 0.
        If CInt(comm.ExecuteScalar) > 0 Then
            IfLibraryContainsCavityExceptBHAndDH = True
        Else
            IfLibraryContainsCavityExceptBHAndDH = False
        End If
        comm.Dispose()
        comm = Nothing
    End Function
    ''' <summary>
    ''' Fills the sorted dictionary with CavityName mapped to a type. Non-footprint rows keep their
    ''' CavityType. Footprint rows of type CV become "FootPrint", and other footprint rows are
    ''' classified from their child cavities. Existing keys are never overwritten, so the first
    ''' value wins. SortedDictionary orders keys itself, regardless of the ORDER BY.
    ''' </summary>
    Public Sub PopulateCavityListWithCavityType(ByVal LibraryName As String, ByRef collCavity As SortedDictionary(Of String, String))
        Dim adapterTableName As New OleDbDataAdapter("Select CavityDataTableName from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        adapterTableName.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibraryName, ""))
        Dim dsTableName As New DataSet()
        adapterTableName.Fill(dsTableName)
        Dim TableName As String = dsTableName.Tables(0).Rows(0)(0)
        dsTableName.Dispose()
        adapterTableName.Dispose()
        adapterTableName = Nothing
        dsTableName = Nothing


        dsTableName = New DataSet()
        adapterTableName = New OleDbDataAdapter("Select CavityName, CavityType, IsFootprint " & _
                                                  "From " & TableName & " order by CavityName", oDatabaseconn)
        adapterTableName.Fill(dsTableName)

        For Each tableCavity As DataTable In dsTableName.Tables
            For Each rowCavity As DataRow In tableCavity.Rows
                ' The column is selected as IsFootprint; DataRow lookup falls back to a
                ' case-insensitive match. The value is converted implicitly to Boolean, and a
                ' DBNull here throws out of the method because this loop has no Try.
                If rowCavity.Item("IsFootPrint") Then
                    If rowCavity.Item("CavityType").ToString.ToLower = "CV".ToLower Then
                        If collCavity.ContainsKey(rowCavity.Item("CavityName").ToString) = False Then
                            collCavity.Add(rowCavity.Item("CavityName").ToString, "FootPrint")
                        End If
                    Else
                        Dim FPBHCount As Int16 = 0
                        Dim FPCVCount As Int16 = 0
                        Dim FPXportcnt As Int16 = 0
                        Dim collFPChildCavity As New Dictionary(Of String, String)
                        ' Fills collFPChildCavity with this footprint's child cavities keyed by
                        ' name; only the values are compared below.
                        GetFootprintChildCavitiesNameAndTypesOnly(LibraryName, rowCavity.Item("CavityName").ToString, collFPChildCavity)
                        For Each item As KeyValuePair(Of String, String) In collFPChildCavity
                            If item.Value.ToLower = "CV".ToLower Then
                                FPCVCount = FPCVCount + 1
                            End If
                            ' FPBHCount counts children of type DH. All three comparisons ignore
                            ' case.
                            If item.Value.ToLower = "DH".ToLower Then
                                FPBHCount = FPBHCount + 1
                            End If
                            If item.Value.ToLower = "Port".ToLower Then
                                FPXportcnt = FPXportcnt + 1
                            End If
                        Next
                        ' The result is "Flange" only when exactly one child is DH or Port and
                        ' none is CV. For example, {DH, other} gives 1+0=1 with no CV, so Flange;
                        ' {DH, Port} gives 2, so FootPrint; {Port, CV} gives FootPrint; no
                        ' children at all gives FootPrint.
                        If CInt(FPBHCount + FPXportcnt) = 1 And FPCVCount = 0 Then
                            If collCavity.ContainsKey(rowCavity.Item("CavityName").ToString) = False Then
                                collCavity.Add(rowCavity.Item("CavityName").ToString, "Flange")
                            End If
                        Else
                            If collCavity.ContainsKey(rowCavity.Item("CavityName").ToString) = False Then
                                collCavity.Add(rowCavity.Item("CavityName").ToString, "FootPrint")
                            End If
                        End If
                    End If
                Else
                    If collCavity.ContainsKey(rowCavity.Item("CavityName").ToString) = False Then
                        collCavity.Add(rowCavity.Item("CavityName").ToString, rowCavity.Item("CavityType").ToString)
                    End If
                End If
            Next rowCavity
        Next tableCavity
        dsTableName.Dispose()
        adapterTableName.Dispose()
        adapterTableName = Nothing
        dsTableName = Nothing
    End Sub
    ''' <summary>
    ''' Appends one TempDataRow (name, type, library name) for every cavity in every library listed
    ''' in LibraryNameIndex, using the same classification as PopulateCavityListWithCavityType.
    ''' Duplicates are not filtered, and the list is not cleared. Rows come grouped by index row,
    ''' then sorted by CavityName.
    ''' </summary>
    Public Sub PopulateCavityListAllWithCavityType(ByRef collCavity As List(Of TempDataRow))
        Dim adapterTableName As New OleDbDataAdapter("Select CavityDataTableName , LibraryName from LibraryNameIndex", oDatabaseconn)
        Dim dsTableName As New DataSet()
        adapterTableName.Fill(dsTableName)

        Dim da As OleDbDataAdapter
        Dim ds As New DataSet()
        For Each tableCavityDataTable As DataTable In dsTableName.Tables
            For Each rowTableName As DataRow In tableCavityDataTable.Rows

                ' Column 0 is CavityDataTableName and column 1 is LibraryName, following the
                ' select order above.
                Dim TableName As String = rowTableName(0)
                ds = New DataSet()
                da = New OleDbDataAdapter("Select CavityName, CavityType, IsFootprint From " & TableName & " order by CavityName", oDatabaseconn)
                da.Fill(ds)


                For Each dt As DataTable In ds.Tables
                    For Each row As DataRow In dt.Rows
                        ' If processing a single row throws, that row is left out and the loop
                        ' continues. Errors from Fill are outside this Try and propagate.
                        Try
                            If row.Item("IsFootPrint") Then
                                If row.Item("CavityType").ToString.ToLower = "CV".ToLower Then

                                    collCavity.Add(New TempDataRow(row.Item("CavityName").ToString, "FootPrint", rowTableName(1)))

                                Else
                                    Dim FPBHCount As Int16 = 0
                                    Dim FPCVCount As Int16 = 0
                                    Dim FPXportcnt As Int16 = 0
                                    Dim collFPChildCavity As New Dictionary(Of String, String)
                                    ' The child lookup is given the library name from the same
                                    ' index row, so children are read from the same library.
                                    GetFootprintChildCavitiesNameAndTypesOnly(rowTableName(1), row.Item("CavityName").ToString, collFPChildCavity)
                                    For Each item As KeyValuePair(Of String, String) In collFPChildCavity
                                        If item.Value.ToLower = "CV".ToLower Then
                                            FPCVCount = FPCVCount + 1
                                        End If
                                        If item.Value.ToLower = "DH".ToLower Then
                                            FPBHCount = FPBHCount + 1
                                        End If
                                        If item.Value.ToLower = "Port".ToLower Then
                                            FPXportcnt = FPXportcnt + 1
                                        End If
                                    Next

                                    If CInt(FPBHCount + FPXportcnt) = 1 And FPCVCount = 0 Then

                                        collCavity.Add(New TempDataRow(row.Item("CavityName").ToString, "Flange", rowTableName(1)))
                                    Else
                                        collCavity.Add(New TempDataRow(row.Item("CavityName").ToString, "FootPrint", rowTableName(1)))
                                    End If
                                End If
                            Else
                                collCavity.Add(New TempDataRow(row.Item("CavityName").ToString, row.Item("CavityType").ToString, rowTableName(1)))
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                Next
                ds.Dispose()
                da.Dispose()
                da = Nothing
                ds = Nothing

            Next
        Next

        dsTableName.Dispose()
        adapterTableName.Dispose()
        adapterTableName = Nothing
        dsTableName = Nothing
    End Sub
    ''' <summary>
    ''' Same walk as PopulateCavityListAllWithCavityType, but every footprint row is tagged
    ''' "FootPrint" whatever its CavityType. No child lookup is made, so "Flange" never appears.
    ''' </summary>
    Public Sub PopulateCavityListAllWithCavityTypeV1(ByRef collCavity As List(Of TempDataRow))
        Dim adapterTableName As New OleDbDataAdapter("Select CavityDataTableName , LibraryName from LibraryNameIndex", oDatabaseconn)
        Dim dsTableName As New DataSet()
        adapterTableName.Fill(dsTableName)

        Dim da As OleDbDataAdapter
        Dim ds As New DataSet()
        For Each tableCavityDataTable As DataTable In dsTableName.Tables
            For Each rowTableName As DataRow In tableCavityDataTable.Rows

                Dim TableName As String = rowTableName(0)
                ds = New DataSet()
                da = New OleDbDataAdapter("Select CavityName, CavityType, IsFootprint From " & TableName & " order by CavityName", oDatabaseconn)
                da.Fill(ds)


                For Each dt As DataTable In ds.Tables
                    For Each row As DataRow In dt.Rows
                        Try
                            If row.Item("IsFootPrint") Then
                                If row.Item("CavityType").ToString.ToLower = "CV".ToLower Then

                                    collCavity.Add(New TempDataRow(row.Item("CavityName").ToString, "FootPrint", rowTableName(1)))

                                Else
                                    collCavity.Add(New TempDataRow(row.Item("CavityName").ToString, "FootPrint", rowTableName(1)))
                                End If
                            Else
                                collCavity.Add(New TempDataRow(row.Item("CavityName").ToString, row.Item("CavityType").ToString, rowTableName(1)))
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                Next
                ds.Dispose()
                da.Dispose()
                da = Nothing
                ds = Nothing

            Next
        Next

        dsTableName.Dispose()
        adapterTableName.Dispose()
        adapterTableName = Nothing
        dsTableName = Nothing
    End Sub
    ''' <summary>
    ''' Adds only rows whose CavityType equals "PORT" ignoring case, or that are footprints, mapping
    ''' CavityName to PlugPort. Add is called without a ContainsKey check, so a repeated name, or a
    ''' key already in collCavity, throws ArgumentException and stops the fill partway.
    ''' </summary>
    Public Sub PopulateCavityListWithXportDetails(ByVal LibraryName As String, ByRef collCavity As SortedDictionary(Of String, String))
        Dim adapterTableName As New OleDbDataAdapter("Select CavityDataTableName from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        adapterTableName.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibraryName, ""))
        Dim dsTableName As New DataSet()
        adapterTableName.Fill(dsTableName)
        Dim TableName As String = dsTableName.Tables(0).Rows(0)(0)
        dsTableName.Dispose()
        adapterTableName.Dispose()
        adapterTableName = Nothing
        dsTableName = Nothing


        dsTableName = New DataSet()
        adapterTableName = New OleDbDataAdapter("Select CavityName, PlugPort, CavityType, IsFootprint " & _
                                                  "From " & TableName & " order by CavityName", oDatabaseconn)
        adapterTableName.Fill(dsTableName)
        Dim i As Integer = 0
        For Each tableCavity As DataTable In dsTableName.Tables
            For Each rowCavity As DataRow In tableCavity.Rows
                ' VB "Or" evaluates both sides, so IsFootPrint is converted on every row,
                ' including Port rows; a DBNull there throws.
                If rowCavity.Item("CavityType").ToString.ToUpper = "Port".ToUpper Or rowCavity.Item("IsFootPrint") Then
                    If rowCavity.Item("IsFootPrint") Then
                        collCavity.Add(rowCavity.Item("CavityName").ToString, rowCavity.Item("PlugPort").ToString)
                        i = i + 1
                    Else
                        collCavity.Add(rowCavity.Item("CavityName").ToString, rowCavity.Item("PlugPort").ToString)
                        i = i + 1
                    End If
                End If

            Next rowCavity
        Next tableCavity
        dsTableName.Dispose()
        adapterTableName.Dispose()
        adapterTableName = Nothing
        dsTableName = Nothing
    End Sub
    ''' <summary>
    ''' Appends TempDataRow (name, PlugPort, library name) for every Port or footprint cavity across
    ''' all libraries in LibraryNameIndex. Duplicates are allowed. There is no Try, so a failing row
    ''' stops the walk and leaves the rows already added in the list.
    ''' </summary>
    Public Sub PopulateCavityListAllWithXportDetails(ByRef collCavity As List(Of TempDataRow))
        Dim adapterTableName As New OleDbDataAdapter("Select CavityDataTableName , LibraryName from LibraryNameIndex", oDatabaseconn)
        Dim dsTableName As New DataSet()
        adapterTableName.Fill(dsTableName)

        Dim da As OleDbDataAdapter
        Dim ds As New DataSet()
        For Each tableCavityDataTable As DataTable In dsTableName.Tables
            For Each rowTableName As DataRow In tableCavityDataTable.Rows

                Dim TableName As String = rowTableName(0)
                ds = New DataSet()
                da = New OleDbDataAdapter("Select CavityName, PlugPort, CavityType, IsFootprint From " & TableName & " order by CavityName", oDatabaseconn)
                da.Fill(ds)

                Dim i As Integer = 0
                For Each dt As DataTable In ds.Tables
                    For Each row As DataRow In dt.Rows
                        If row.Item("CavityType").ToString.ToUpper = "Port".ToUpper Or row.Item("IsFootPrint") Then
                            If row.Item("IsFootPrint") Then
                                collCavity.Add(New TempDataRow(row.Item("CavityName").ToString, row.Item("PlugPort").ToString, rowTableName(1)))
                                i = i + 1
                            Else
                                collCavity.Add(New TempDataRow(row.Item("CavityName").ToString, row.Item("PlugPort").ToString, rowTableName(1)))
                                i = i + 1
                            End If
                        End If
                    Next
                Next
                ds.Dispose()
                da.Dispose()
                da = Nothing
                ds = Nothing

            Next
        Next

        dsTableName.Dispose()
        adapterTableName.Dispose()
        adapterTableName = Nothing
        dsTableName = Nothing
    End Sub
End Class
