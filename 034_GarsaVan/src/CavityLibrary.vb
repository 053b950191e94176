Imports VESTDatabaseConnectionLib
Partial Public Class CavityLibrary
    Inherits IO.IOException
    ''' <summary>
    ''' The connection opened by whichever constructor runs; every Populate method below queries it
    ''' and assumes it is already open.
    ''' </summary>
    Private oDatabaseconn As System.Data.OleDb.OleDbConnection
#Region "Initialize Parameters"
    Private ColumnField As ArrayList
    ''' <summary>
    ''' Holds the path argument exactly as passed, before a trailing backslash is added; in the SQL
    ''' branch this raw value is used as the whole connection string.
    ''' </summary>
    Private dbPath As String
    Private dbUnit As String


    ''' <summary>
    ''' Fuction to connect the database, Throws  File not found exception
    ''' </summary>
    ''' <param name="DataBasePath"></param>
    ''' <param name="strUnit"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DataBasePath As [String], ByVal strUnit As [String], ByVal UseSQLDB As Boolean, ByVal SQLDbParam As VESTMDToolsSqlSetting)
        ' The raw argument is kept in dbPath because DataBasePath is rewritten below into a full
        ' file path, while the SQL branch needs the original text.
        dbPath = DataBasePath
        dbUnit = strUnit
        ' Built before UseSqlConnection is tested, so the Access-or-SQL branch reads that flag as
        ' it stands after this construction; the local reference itself is not used again.
        Dim obj As SqlDataConnection = New SqlDataConnection(dbPath, dbUnit, UseSQLDB, SQLDbParam, False)
        Try
            If (UseSqlConnection = False) Then
                ' Adds a separator so that appending a file name gives folder\file rather than
                ' gluing the name onto the last folder name.
                If Not (DataBasePath.EndsWith("\")) Then
                    DataBasePath += "\"
                End If
                ' The probe always checks the Inch file, even when a metric library is asked for.
                ' If that file with the current DBExtension is missing but
                ' InchVESTMDToolsLibrary.mdb exists, DBExtension becomes .mdb and the chosen unit
                ' file is opened with that extension. If neither exists the constructor throws.
                If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary" & DBExtension) Then
                    If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary.mdb") Then
                        Throw New IO.FileNotFoundException("Cavity Library does not exist on specified path")
                    Else
                        DBExtension = ".mdb"
                    End If
                End If

                ' The unit test ignores case, so "Inch" and "INCH" both pick the inch file; any
                ' other value, such as "mm" or an empty string, picks the MM file. A Nothing unit
                ' fails here and leaves through the catch below.
                If (strUnit.ToLower = "Inch".ToLower) Then
                    DataBasePath = DataBasePath & "InchVESTMDToolsLibrary" & DBExtension
                Else
                    DataBasePath = DataBasePath & "MMVESTMDToolsLibrary" & DBExtension
                End If

                ' The data source is the unit-specific file path built above, opened through the
                ' ACE OLE DB 12.0 provider.
                oDatabaseconn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")
            Else
                ' In SQL mode the path argument is not a folder; it is passed unchanged as an OLE
                ' DB connection string.
                oDatabaseconn = New System.Data.OleDb.OleDbConnection(dbPath)
            End If
            ' The connection stays open after the constructor returns, so the Populate methods can
            ' run one after another on it.
            oDatabaseconn.Open()

        Catch ex As Exception
            ' Every failure in the block, whether a missing file, a bad connection string or a
            ' provider error, reaches the caller as FileNotFoundException carrying only the
            ' original message.
            Throw New System.IO.FileNotFoundException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the constructor above, but SqlDataConnection is built without SQL settings, so
    ''' the branch again depends on UseSqlConnection after that construction.
    ''' </summary>
    Public Sub New(ByVal DataBasePath As [String], ByVal strUnit As [String])
        dbPath = DataBasePath
        dbUnit = strUnit
        Dim obj As SqlDataConnection = New SqlDataConnection(dbPath, dbUnit, False)
        Try
            If (UseSqlConnection = False) Then
                If Not (DataBasePath.EndsWith("\")) Then
                    DataBasePath += "\"
                End If
                If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary" & DBExtension) Then
                    If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary.mdb") Then
                        Throw New IO.FileNotFoundException("Cavity Library does not exist on specified path")
                    Else
                        DBExtension = ".mdb"
                    End If
                End If
                If (strUnit.ToLower = "Inch".ToLower) Then
                    DataBasePath = DataBasePath & "InchVESTMDToolsLibrary" & DBExtension
                Else
                    DataBasePath = DataBasePath & "MMVESTMDToolsLibrary" & DBExtension
                End If
                oDatabaseconn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")
            Else
                oDatabaseconn = New System.Data.OleDb.OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()

        Catch ex As Exception
            Throw New System.IO.FileNotFoundException(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Fuction to connect the database
    ''' </summary>
    ''' <param name="DataBasePath"></param>
    ''' <param name="strUnit"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DataBasePath As [String], ByVal strUnit As [String], ByVal UseLibraryMode As Boolean)
        dbPath = DataBasePath
        dbUnit = strUnit
        Dim obj As SqlDataConnection
        ' With library mode off, no SqlDataConnection is built and UseSqlConnection is forced to
        ' False, so the Access file is always opened. Later calls that test UseSqlConnection, such
        ' as PopulateAllXPortCavities, then use the Access query form.
        If UseLibraryMode = True Then
            obj = New SqlDataConnection(dbPath, dbUnit, False)
        Else
            UseSqlConnection = False
        End If

        Try
            If (UseSqlConnection = False) Then

                If Not (DataBasePath.EndsWith("\")) Then
                    DataBasePath += "\"
                End If
                If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary" & DBExtension) Then
                    If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary.mdb") Then
                        Throw New IO.FileNotFoundException("Cavity Library does not exist on specified path")
                    Else
                        DBExtension = ".mdb"
                    End If
                End If

                If (strUnit.ToLower = "Inch".ToLower) Then
                    DataBasePath = DataBasePath & "InchVESTMDToolsLibrary" & DBExtension
                Else
                    DataBasePath = DataBasePath & "MMVESTMDToolsLibrary" & DBExtension
                End If

                oDatabaseconn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")
            Else
                oDatabaseconn = New System.Data.OleDb.OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()

        Catch ex As Exception
            Throw New System.IO.FileNotFoundException(ex.Message)
        End Try
    End Sub


#End Region


    ''' <summary>
    ''' Fills the caller's array with the LibraryName of every row in LibraryNameIndex, in whatever
    ''' order the query returns them, since it has no ORDER BY.
    ''' </summary>
    Public Sub PopulateLibraryName(ByRef collLibrary() As String)
        ' Because the array starts with one slot, an empty index table gives the caller a
        ' one-element array holding Nothing, not an empty array.
        ReDim collLibrary(0)
        Dim Count As Integer = 0
        Dim oleDbDataAdapter1 As New System.Data.OleDb.OleDbDataAdapter("Select * From LibraryNameIndex", oDatabaseconn)
        Dim Ds As New DataSet
        oleDbDataAdapter1.Fill(Ds)

        Dim dtTable As System.Data.DataTable
        For Each dtTable In Ds.Tables
            For Each dtrow As System.Data.DataRow In dtTable.Rows
                ' The array grows by one slot per row, so after three rows it holds indices 0 to 2
                ' and its length equals the row count.
                ReDim Preserve collLibrary(Count)
                collLibrary(Count) = dtrow("LibraryName").ToString
                Count = Count + 1
            Next
        Next
        oleDbDataAdapter1.Dispose()
        oleDbDataAdapter1 = Nothing
        Ds = Nothing
    End Sub

    ''' <summary>
    ''' Works in two steps: it looks up the cavity table named for this library in LibraryNameIndex,
    ''' then reads that table's cavity names in CavityName order.
    ''' </summary>
    Public Sub PopulateCavityList(ByVal LibraryName As String, ByRef collCavity() As String)
        Dim Count As Integer
        Dim CavityTableName As String
        ' OLE DB binds the ? placeholder by position, so the parameter name is only a label. A
        ' Nothing library name is sent as an empty string.
        Dim oleDbDataAdapter1 As New System.Data.OleDb.OleDbDataAdapter("Select CavityDataTableName from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oleDbDataAdapter1.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibraryName, ""))
        Dim Ds As New DataSet
        oleDbDataAdapter1.Fill(Ds)
        ' Only the first matching index row is used. If no library matches, Rows(0) throws and the
        ' exception reaches the caller.
        CavityTableName = CStr(Ds.Tables(0).Rows(0).Item(0))

        Ds.Dispose()
        oleDbDataAdapter1.Dispose()
        oleDbDataAdapter1 = Nothing
        Ds = Nothing

        Ds = New DataSet
        ' The table name comes from the index row and goes into the SQL text as is, because a
        ' table name cannot be passed as a parameter.
        oleDbDataAdapter1 = New System.Data.OleDb.OleDbDataAdapter("Select CavityName From " & CavityTableName & " order by CavityName", oDatabaseconn)
        oleDbDataAdapter1.Fill(Ds)
        Count = 0
        Erase collCavity

        Dim dtTable As System.Data.DataTable
        For Each dtTable In Ds.Tables
            For Each dtrow As System.Data.DataRow In dtTable.Rows
                ' The caller's array is cleared first. With no rows it is left as Nothing;
                ' otherwise it ends up exactly as long as the row count.
                ReDim Preserve collCavity(Count)
                collCavity(Count) = dtrow("CavityName").ToString
                Count = Count + 1
            Next
        Next

        Ds.Dispose()
        oleDbDataAdapter1.Dispose()
        oleDbDataAdapter1 = Nothing
        Ds = Nothing
    End Sub

    ''' <summary>
    ''' Maps each cavity name in one library to a label: a non-footprint row keeps its stored
    ''' CavityType, and a footprint row becomes FootPrint or Flange depending on its child cavities.
    ''' </summary>
    Public Sub PopulateCavityListWithCavityType(ByVal LibraryName As String, ByRef collCavity As SortedDictionary(Of String, String))
        Dim CavityTableName As String
        Dim oleDbDataAdapter1 As New System.Data.OleDb.OleDbDataAdapter("Select CavityDataTableName from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oleDbDataAdapter1.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibraryName, ""))
        Dim Ds As New DataSet
        oleDbDataAdapter1.Fill(Ds)
        CavityTableName = CStr(Ds.Tables(0).Rows(0).Item(0))
        Ds.Dispose()
        oleDbDataAdapter1.Dispose()
        oleDbDataAdapter1 = Nothing
        Ds = Nothing

        Ds = New DataSet
        oleDbDataAdapter1 = New System.Data.OleDb.OleDbDataAdapter("Select CavityName, CavityType, IsFootprint From " & CavityTableName & " order by CavityName", oDatabaseconn)
        oleDbDataAdapter1.Fill(Ds)
        ' These counters are reset for each footprint row before its children are counted, so
        ' totals never carry over from one footprint to the next.
        Dim numCVInFootprint As Int16
        Dim numDHInFootprint As Int16
        Dim numXportInFootprint As Int16

        Dim dtTable As System.Data.DataTable
        For Each dtTable In Ds.Tables
            For Each dtrow As System.Data.DataRow In dtTable.Rows
                ' CBool needs a usable value; a DBNull in IsFootprint throws here and stops the
                ' whole call.
                If CBool(dtrow("IsFootPrint")) Then
                    ' A footprint whose own type is CV is labelled FootPrint at once, without
                    ' reading its children.
                    If dtrow("CavityType").ToString.ToLower = "CV".ToLower Then
                        ' SortedDictionary.Add throws on a name already present, including names
                        ' the caller put in before the call, because the dictionary is not
                        ' cleared. Keys come out in the dictionary's own sort order, not in the
                        ' query's order.
                        collCavity.Add(dtrow("CavityName").ToString, "FootPrint")
                    Else
                        numDHInFootprint = 0
                        numCVInFootprint = 0
                        numXportInFootprint = 0
                        Dim collFootPrintChildCavities As New Dictionary(Of String, String)
                        ' After this call the dictionary is read as child cavity name to child
                        ' type, and only the types are counted.
                        GetFootprintChildCavitiesNameAndTypesOnly(LibraryName, dtrow("CavityName").ToString, collFootPrintChildCavities)
                        For Each CavityName As KeyValuePair(Of String, String) In collFootPrintChildCavities
                            ' Types are compared without regard to case. Types other than CV, DH
                            ' and Port are not counted at all.
                            If CavityName.Value.ToLower = "CV".ToLower Then
                                numCVInFootprint = numCVInFootprint + 1
                            End If
                            If CavityName.Value.ToLower = "DH".ToLower Then
                                numDHInFootprint = numDHInFootprint + 1
                            End If
                            If CavityName.Value.ToLower = "Port".ToLower Then
                                numXportInFootprint = numXportInFootprint + 1
                            End If
                        Next
                        ' Flange means exactly one DH-or-Port child and no CV child. Children {DH}
                        ' give 1+0=1 with no CV, so Flange. {DH, Port} give 2, so FootPrint.
                        ' {Port, CV} has a CV, so FootPrint. No children give 0, so FootPrint.
                        If (numDHInFootprint + numXportInFootprint) = 1 And numCVInFootprint = 0 Then
                            collCavity.Add(dtrow("CavityName").ToString, "Flange")
                        Else
                            collCavity.Add(dtrow("CavityName").ToString, "FootPrint")
                        End If
                    End If


                Else
                    ' A row that is not a footprint keeps its stored CavityType text, for example
                    ' CV, DH or Port.
                    collCavity.Add(dtrow("CavityName").ToString, dtrow("CavityType").ToString)
                End If
            Next
        Next

        Ds.Dispose()
        oleDbDataAdapter1.Dispose()
        oleDbDataAdapter1 = Nothing
        Ds = Nothing

    End Sub
    ''' <summary>
    ''' Applies the same labelling as PopulateCavityListWithCavityType to every library in the
    ''' index. Each entry also carries its library name, so the same cavity name may appear once per
    ''' library.
    ''' </summary>
    Public Sub PopulateCavityListAllWithCavityType(ByRef collCavity As List(Of TempDataRow))
        Dim CavityTableName As String
        Dim oleDbDataAdapter1 As New System.Data.OleDb.OleDbDataAdapter("Select CavityDataTableName , LibraryName from LibraryNameIndex", oDatabaseconn)
        Dim Ds As New DataSet
        oleDbDataAdapter1.Fill(Ds)
        Dim oleDbDataAdapter2 As System.Data.OleDb.OleDbDataAdapter
        Dim Ds2 As DataSet = New DataSet


        Dim dtTable As System.Data.DataTable
        Dim dtrow As System.Data.DataRow
        Dim dtTable1 As System.Data.DataTable
        Dim dtrow1 As System.Data.DataRow
        For Each dtTable In Ds.Tables
            For Each dtrow In dtTable.Rows
                ' Column 0 of the index row is the cavity table name; column 1, the library name,
                ' is passed to each TempDataRow and to the child lookup.
                CavityTableName = CStr(dtrow(0))
                Ds2 = New DataSet
                oleDbDataAdapter2 = New System.Data.OleDb.OleDbDataAdapter("Select CavityName, CavityType, IsFootprint From " & CavityTableName & " order by CavityName", oDatabaseconn)
                ' This Fill is outside the per-row Try, so a library whose table cannot be queried
                ' stops the whole call, and entries added so far stay in the list.
                oleDbDataAdapter2.Fill(Ds2)
                ' Declared once per library but reset for each footprint row below, so counts stay
                ' per footprint.
                Dim numCVInFootprint As Int16
                Dim numDHInFootprint As Int16
                Dim numXportInFootprint As Int16
                For Each dtTable1 In Ds2.Tables
                    For Each dtrow1 In dtTable1.Rows
                        ' Any failure on a single row, such as a null IsFootprint or a failed
                        ' child lookup, is ignored; that row is skipped and the loop moves on to
                        ' the next one.
                        Try
                            If CBool(dtrow1("IsFootPrint")) Then
                                If dtrow1("CavityType").ToString.ToLower = "CV".ToLower Then
                                    collCavity.Add(New TempDataRow(dtrow1("CavityName").ToString, "FootPrint", dtrow(1)))
                                Else
                                    numDHInFootprint = 0
                                    numCVInFootprint = 0
                                    numXportInFootprint = 0
                                    Dim collFootPrintChildCavities As New Dictionary(Of String, String)
                                    GetFootprintChildCavitiesNameAndTypesOnly(dtrow(1), dtrow1("CavityName").ToString, collFootPrintChildCavities)
                                    For Each CavityName As KeyValuePair(Of String, String) In collFootPrintChildCavities
                                        If CavityName.Value.ToLower = "CV".ToLower Then
                                            numCVInFootprint = numCVInFootprint + 1
                                        End If
                                        If CavityName.Value.ToLower = "DH".ToLower Then
                                            numDHInFootprint = numDHInFootprint + 1
                                        End If
                                        If CavityName.Value.ToLower = "Port".ToLower Then
                                            numXportInFootprint = numXportInFootprint + 1
                                        End If
                                    Next
                                    ' Same Flange rule as the single-library version: one DH or
                                    ' Port child in total and no CV child.
                                    If (numDHInFootprint + numXportInFootprint) = 1 And numCVInFootprint = 0 Then
                                        collCavity.Add(New TempDataRow(dtrow1("CavityName").ToString, "Flange", dtrow(1)))
                                    Else
                                        collCavity.Add(New TempDataRow(dtrow1("CavityName").ToString, "FootPrint", dtrow(1)))
                                    End If
                                End If
                            Else
                                collCavity.Add(New TempDataRow(dtrow1("CavityName").ToString, dtrow1("CavityType").ToString, dtrow(1)))
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                Next
                Ds2.Dispose()
                oleDbDataAdapter2.Dispose()
                oleDbDataAdapter2 = Nothing
                Ds2 = Nothing
            Next

        Next

        Ds.Dispose()
        oleDbDataAdapter1.Dispose()
        oleDbDataAdapter1 = Nothing
        Ds = Nothing

    End Sub


    ''' <summary>
    ''' Maps each Port or footprint cavity in one library to its PlugPort value as text, rather than
    ''' to its type.
    ''' </summary>
    Public Sub PopulateCavityListWithXportDetails(ByVal LibraryName As String, ByRef collCavity As SortedDictionary(Of String, String))
        Dim Count As Integer
        Dim CavityTableName As String
        Dim oleDbDataAdapter1 As New System.Data.OleDb.OleDbDataAdapter("Select CavityDataTableName from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oleDbDataAdapter1.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibraryName, ""))
        Dim Ds As New DataSet
        oleDbDataAdapter1.Fill(Ds)
        CavityTableName = CStr(Ds.Tables(0).Rows(0).Item(0))
        Ds.Dispose()
        oleDbDataAdapter1.Dispose()
        oleDbDataAdapter1 = Nothing
        Ds = Nothing

        Ds = New DataSet
        oleDbDataAdapter1 = New System.Data.OleDb.OleDbDataAdapter("Select CavityName, PlugPort, CavityType, IsFootprint From " & CavityTableName & " order by CavityName", oDatabaseconn)
        oleDbDataAdapter1.Fill(Ds)
        Count = 0

        Dim dtTable As System.Data.DataTable
        For Each dtTable In Ds.Tables
            For Each dtrow As System.Data.DataRow In dtTable.Rows
                ' Or evaluates both sides, so IsFootPrint is always read and converted to Boolean.
                ' A row qualifies if its type is Port in any case or it is a footprint.
                If dtrow("CavityType").ToString.ToUpper = "Port".ToUpper Or dtrow("IsFootPrint") Then
                    ' Both branches add the same name and PlugPort text, so the output is the same
                    ' either way.
                    If CBool(dtrow("IsFootPrint")) Then
                        collCavity.Add(dtrow("CavityName").ToString, dtrow("PlugPort").ToString)
                        Count = Count + 1
                    Else
                        collCavity.Add(dtrow("CavityName").ToString, dtrow("PlugPort").ToString)
                        Count = Count + 1
                    End If
                End If

            Next
        Next

        Ds.Dispose()
        oleDbDataAdapter1.Dispose()
        oleDbDataAdapter1 = Nothing
        Ds = Nothing
    End Sub

    ''' <summary>
    ''' Collects the Port and footprint cavities of every library with their PlugPort text and
    ''' library name. Nothing here catches errors, so a bad table or row ends the call with the list
    ''' partly filled.
    ''' </summary>
    Public Sub PopulateCavityListAllWithXportDetails(ByRef collCavity As List(Of TempDataRow))
        Dim CavityTableName As String
        Dim oleDbDataAdapter1 As New System.Data.OleDb.OleDbDataAdapter("Select CavityDataTableName , LibraryName from LibraryNameIndex", oDatabaseconn)
        Dim Ds As New DataSet
        oleDbDataAdapter1.Fill(Ds)
        Dim oleDbDataAdapter2 As System.Data.OleDb.OleDbDataAdapter
        Dim Ds2 As DataSet = New DataSet

        Dim Count As Integer

        Dim dtTable As System.Data.DataTable
        Dim dtrow As System.Data.DataRow
        Dim dtTable1 As System.Data.DataTable
        Dim dtrow1 As System.Data.DataRow

        For Each dtTable In Ds.Tables
            For Each dtrow In dtTable.Rows

                CavityTableName = CStr(dtrow(0))
                Ds2 = New DataSet
                oleDbDataAdapter2 = New System.Data.OleDb.OleDbDataAdapter("Select CavityName, PlugPort, CavityType, IsFootprint From " & CavityTableName & " order by CavityName", oDatabaseconn)

                oleDbDataAdapter2.Fill(Ds2)

                Count = 0
                For Each dtTable1 In Ds2.Tables
                    For Each dtrow1 In dtTable1.Rows

                        ' Same test as the single-library version: a Port type in any case, or a
                        ' footprint.
                        If dtrow1("CavityType").ToString.ToUpper = "Port".ToUpper Or dtrow1("IsFootPrint") Then
                            If CBool(dtrow1("IsFootPrint")) Then
                                collCavity.Add(New TempDataRow(dtrow1("CavityName").ToString, dtrow1("PlugPort").ToString, dtrow(1)))
                                Count = Count + 1
                            Else
                                collCavity.Add(New TempDataRow(dtrow1("CavityName").ToString, dtrow1("PlugPort").ToString, dtrow(1)))
                                Count = Count + 1
                            End If
                        End If
                    Next

                Next

                Ds2.Dispose()
                oleDbDataAdapter2.Dispose()
                oleDbDataAdapter2 = Nothing
                Ds2 = Nothing
            Next


        Next

        Ds.Dispose()
        oleDbDataAdapter1.Dispose()
        oleDbDataAdapter1 = Nothing
        Ds = Nothing

    End Sub

    ''' <summary>
    ''' For every library, lists cavities flagged PlugPort that are Port or footprint cavities. Each
    ''' entry carries the IsFootPrint value as text in place of a type, together with the library
    ''' name.
    ''' </summary>
    Public Sub PopulateAllXPortCavities(ByRef collCavity As List(Of TempDataRow))
        Dim CavityTableName As String
        Dim oleDbDataAdapter1 As New System.Data.OleDb.OleDbDataAdapter("Select CavityDataTableName , LibraryName from LibraryNameIndex", oDatabaseconn)
        Dim Ds As New DataSet
        oleDbDataAdapter1.Fill(Ds)
        Dim oleDbDataAdapter2 As System.Data.OleDb.OleDbDataAdapter
        Dim Ds2 As DataSet = New DataSet

        Dim dtTable As System.Data.DataTable
        Dim dtrow As System.Data.DataRow
        Dim dtTable1 As System.Data.DataTable
        Dim dtrow1 As System.Data.DataRow

        For Each dtTable In Ds.Tables
            For Each dtrow In dtTable.Rows

                CavityTableName = CStr(dtrow(0))
                Ds2 = New DataSet
                ' Access takes the True literal. The other branch builds "where PlugPort =  1", so
                ' the flag is compared as a number.
                If Not UseSqlConnection Then
                    oleDbDataAdapter2 = New System.Data.OleDb.OleDbDataAdapter("Select CavityName, PlugPort, CavityType, IsFootprint From " & CavityTableName & " where PlugPort =  True order by CavityName", oDatabaseconn)
                Else
                    oleDbDataAdapter2 = New System.Data.OleDb.OleDbDataAdapter("Select CavityName, PlugPort, CavityType, IsFootprint From " & CavityTableName & " where PlugPort =  " & 1 & " order by CavityName", oDatabaseconn)
                End If

                oleDbDataAdapter2.Fill(Ds2)

                For Each dtTable1 In Ds2.Tables
                    For Each dtrow1 In dtTable1.Rows
                        If dtrow1("CavityType").ToString.ToUpper = "Port".ToUpper Or dtrow1("IsFootPrint") Then
                            ' The second value is IsFootPrint converted to text, so it reads
                            ' "True" or "False" for a Boolean column.
                            collCavity.Add(New TempDataRow(dtrow1("CavityName").ToString, dtrow1("IsFootPrint").ToString, dtrow(1)))
                        End If
                    Next
                Next

                Ds2.Dispose()
                oleDbDataAdapter2.Dispose()
                oleDbDataAdapter2 = Nothing
                Ds2 = Nothing
            Next


        Next

        Ds.Dispose()
        oleDbDataAdapter1.Dispose()
        oleDbDataAdapter1 = Nothing
        Ds = Nothing
    End Sub

    ''' <summary>
    ''' Like PopulateCavityListWithCavityType but limited to PlugPort rows of one library. A
    ''' footprint is always labelled FootPrint here, with no Flange check on its children.
    ''' </summary>
    Public Sub PopulateXportOnlyFromLibrary(ByVal LibraryName As String, ByRef collCavity As SortedDictionary(Of String, String))
        Dim CavityTableName As String
        Dim oleDbDataAdapter1 As New System.Data.OleDb.OleDbDataAdapter("Select CavityDataTableName from LibraryNameIndex where LibraryName = ?", oDatabaseconn)
        oleDbDataAdapter1.SelectCommand.Parameters.AddWithValue("@LibraryName", If(LibraryName, ""))
        Dim Ds As New DataSet
        oleDbDataAdapter1.Fill(Ds)
        CavityTableName = CStr(Ds.Tables(0).Rows(0).Item(0))
        Ds.Dispose()
        oleDbDataAdapter1.Dispose()
        oleDbDataAdapter1 = Nothing
        Ds = Nothing
        Ds = New DataSet
        ' The PlugPort filter takes the same two forms as in PopulateAllXPortCavities, chosen by
        ' UseSqlConnection.
        If Not UseSqlConnection Then
            oleDbDataAdapter1 = New System.Data.OleDb.OleDbDataAdapter("Select CavityName, PlugPort, CavityType, IsFootprint From " & CavityTableName & " where PlugPort =  True order by CavityName", oDatabaseconn)
        Else
            oleDbDataAdapter1 = New System.Data.OleDb.OleDbDataAdapter("Select CavityName, PlugPort, CavityType, IsFootprint From " & CavityTableName & " where PlugPort =  " & 1 & " order by CavityName", oDatabaseconn)
        End If
        oleDbDataAdapter1.Fill(Ds)
        Dim dtTable As System.Data.DataTable
        For Each dtTable In Ds.Tables
            For Each dtrow As System.Data.DataRow In dtTable.Rows
                ' After the PlugPort filter, a row is kept only if it is a Port or a footprint.
                ' Add throws on a name already in the caller's dictionary.
                If dtrow("CavityType").ToString.ToUpper = "Port".ToUpper Or dtrow("IsFootPrint") Then
                    If CBool(dtrow("IsFootPrint")) Then
                        collCavity.Add(dtrow("CavityName").ToString, "FootPrint")
                    Else
                        collCavity.Add(dtrow("CavityName").ToString, dtrow("CavityType").ToString)
                    End If
                End If
            Next
        Next

        Ds.Dispose()
        oleDbDataAdapter1.Dispose()
        oleDbDataAdapter1 = Nothing
        Ds = Nothing
    End Sub
End Class
