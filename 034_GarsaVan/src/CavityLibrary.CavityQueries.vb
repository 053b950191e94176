Imports System.Data.OleDb
Imports System.IO


Partial Public Class CavityLibrary : Inherits IOException

    '12.2.3 code additions   

    ''' <summary>
    ''' Looks up each cavity name through FindTableName and collects the names that no library's
    ''' cavity table contains. The input array is only read, and an empty collection means every
    ''' name was found. Duplicate invalid names are added once per occurrence, because no key is
    ''' given.
    ''' </summary>
    Public Function GetInvalidCavities(ByRef cavityColl() As String) As Collection
        Dim Invalidcavitycoll As New Collection
        Dim i As Integer = 0
        Dim oCavity As String
        Dim TablePhysicalName As String
        Dim FootPrintTable As String
        Dim LibCodeValue As String
        Dim retValue As Integer
        Dim PartNameCurrentLibrary As String
        Dim PartNameFootprintsLibrary As String
        Dim envelopvalue As String

        For i = 0 To cavityColl.Length - 1
            TablePhysicalName = ""
            FootPrintTable = ""
            ' LibCodeValue is passed as FindTableName's library-name filter, so clearing it makes
            ' every pass search all libraries rather than only the library matched for the
            ' previous cavity.
            LibCodeValue = ""
            oCavity = cavityColl(i).ToString
            ' Only the -1 return matters here; the table and library names written back are
            ' discarded.
            retValue = FindTableName(oCavity, TablePhysicalName, FootPrintTable, LibCodeValue)
            If retValue = -1 Then
                Invalidcavitycoll.Add(oCavity, Nothing, Nothing, Nothing)
            End If
        Next
        Return Invalidcavitycoll
    End Function

    ''' <summary>
    ''' Resolves the library's cavity data table from LibraryNameIndex, then reads the cavity's
    ''' IsFootPrint flag from that table. An unknown library gives False without a second query.
    ''' </summary>
    Public Function IsFootPrint(ByVal LibraryName As String, ByVal CavityName As String) As Boolean
        Dim CavityTableName As String
        Dim sqlCommand As String = "Select CavityDataTableName from" & " " & "LibraryNameIndex" & " " & "where LibraryName = " & "'" & Replace(LibraryName, "'", "''") & "'"
        CavityTableName = GetStringValueUsingCommandExecuteScalar(sqlCommand)
        If CavityTableName <> String.Empty Then
            sqlCommand = "Select IsFootPrint From " & CavityTableName & " " & "Where CavityName ='" & Replace(CavityName, "'", "''") & "'"
            Return GetBooleanValueUsingCommandExecuteScalar(sqlCommand)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads the same flag as the two-argument overload, but finds the library by searching all of
    ''' them through FindTableName. The first library that holds the cavity name decides, and a name
    ''' found in no library gives False.
    ''' </summary>
    Public Function IsFootPrint(ByVal CavityName As String) As Boolean
        Dim sqlCommand As String

        Dim CavityTableName As String = ""
        Dim FootprintTable As String = ""
        Dim oCavityCirlce0Dia As String
        ' An empty library name makes FindTableName scan every library instead of one.
        Dim LibName As String = ""
        If FindTableName(CavityName, CavityTableName, FootprintTable, LibName) <> -1 Then
            sqlCommand = "Select IsFootPrint From " & CavityTableName & " " & "Where CavityName ='" & Replace(CavityName, "'", "''") & "'"
            Return GetBooleanValueUsingCommandExecuteScalar(sqlCommand)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads Circle0Dia for the first library that holds the cavity and passes it to
    ''' EvaluateToDouble. An unknown cavity gives the string "0".
    ''' </summary>
    Public Function GetStep0Dia(ByVal CavityName As String) As String
        Dim sqlCommand As String

        Dim CavityTableName As String = ""
        Dim FootprintTable As String = ""
        Dim oCavityCirlce0Dia As String
        Dim LibName As String = ""
        If FindTableName(CavityName, CavityTableName, FootprintTable, LibName) <> -1 Then
            sqlCommand = "Select Circle0Dia From " & CavityTableName & " " & "Where CavityName ='" & Replace(CavityName, "'", "''") & "'"
            Return EvaluateToDouble(GetStringValueUsingCommandExecuteScalar(sqlCommand))
        End If
        Return "0"
    End Function

    ''' <summary>
    ''' Returns the CavityIndex of strCavityName, or -1, and writes the matching library's cavity
    ''' table, footprint table and library name back through the ByRef arguments. With a non-empty
    ''' TempLibName only that library's row of LibraryNameIndex is read. Otherwise libraries are
    ''' tried in reader order and the first whose cavity table holds the name wins. LibraryCode is
    ''' filled only when the caller passes a non-Nothing value, so callers pass "" to request it.
    ''' </summary>
    Private Function FindTableName(ByVal strCavityName As String, ByRef CavityTableName As String, ByRef FootPrintTableName As String, ByRef TempLibName As String, Optional ByRef LibraryCode As String = Nothing) As Integer
        Dim strText As String
        Dim drRead As OleDbDataReader
        Dim dReader As OleDbDataReader
        Dim retTableName As String
        If TempLibName <> "" Then
            strText = "Select CavityDataTableName,FootprintDataTableName,LibraryName,LibraryCode from LibraryNameIndex where LibraryName='" _
            & Replace(TempLibName, "'", "''") & "'"
        Else
            strText = "Select CavityDataTableName,FootprintDataTableName,LibraryName,LibraryCode  from LibraryNameIndex"
        End If
        drRead = GetDataReaderReader(strText)
        Dim intCavityIndex As Integer = -1
        Try
            ' The outputs are overwritten for each library tried and cleared again on a miss, so
            ' after a full miss every ByRef output is empty and the index stays -1.
            Do While drRead.Read
                TempLibName = drRead("LibraryName")
                CavityTableName = drRead("CavityDataTableName")
                FootPrintTableName = drRead("FootprintDataTableName")
                If LibraryCode IsNot Nothing Then
                    LibraryCode = drRead("LibraryCode")
                End If
                ' Each library has its own cavity table, so the cavity name is looked up one table
                ' at a time.
                strText = "Select CavityIndex from " & CavityTableName & " where CavityName = " & "'" & Replace(strCavityName, "'", "''") & "'"
                dReader = GetDataReaderReader(strText)
                If dReader.Read Then
                    intCavityIndex = dReader("CavityIndex")
                    dReader.Close()
                    dReader = Nothing
                    ' Stopping at the first match keeps that library's values in the ByRef
                    ' outputs.
                    Exit Do
                Else
                    CavityTableName = String.Empty
                    FootPrintTableName = String.Empty
                    TempLibName = String.Empty
                    If LibraryCode IsNot Nothing Then
                        LibraryCode = String.Empty
                    End If
                    dReader.Close()
                    dReader = Nothing
                End If
            Loop
        Catch ex As Exception
            ' Read errors are shown to the user and swallowed. The caller then gets whatever index
            ' was found before the error, or -1.
            MsgBox("Error while reading data from Cavity Library" & vbCrLf & ex.Message)
        Finally
            ' The library reader is closed here on every path, including the early Exit Do.
            drRead.Close()
            drRead = Nothing
        End Try
        Return intCavityIndex
    End Function
    ''' <summary>
    ''' Returns the CavityIndex of the first row in the given cavity table whose CavityName matches,
    ''' or -1 when no row does.
    ''' </summary>
    Private Function getCavityIndex(ByVal cavityTableName As String, ByVal CavityName As String) As Integer
        Dim sqlCommand As String = ""
        Dim sqlReader As OleDbDataReader
        getCavityIndex = -1
        'it is cavity
        sqlCommand = "select * from " & cavityTableName & " where CavityName = " & "'" & Replace(CavityName, "'", "''") & "'"
        sqlReader = GetDataReaderReader(sqlCommand)
        If sqlReader.Read Then
            getCavityIndex = sqlReader("CavityIndex")
        End If
        sqlReader.Close()
    End Function

    ''' <summary>
    ''' Returns the EnvelopDimensions of the cavity's footprint row for the fixed port application
    ''' name below. The result is an empty string when the cavity is unknown or has no such row.
    ''' </summary>
    Public Function GetFootPrintEnvelope(ByVal CavityName As String) As String
        Dim sqlCommand As String
        Dim sqlValue As String
        Dim TableName As String = ""
        Dim FootPrintTableName As String = ""
        Dim cmdText As String
        Dim reader As OleDbDataReader
        Dim PortApplicationName As String
        Dim CavityIndex As Integer = -1
        GetFootPrintEnvelope = ""
        PortApplicationName = "BH1"
        ' The literal "" goes in as the library filter, so all libraries are searched; the library
        ' name written back is not kept.
        CavityIndex = FindTableName(CavityName, TableName, FootPrintTableName, "")
        If CavityIndex <> -1 Then
            cmdText = "Select * from " & FootPrintTableName & " where PortApplicationName='" & PortApplicationName & "' " & " AND CavityIndex=" & CStr(CavityIndex)
            reader = GetDataReaderReader(cmdText)
            ' If several footprint rows match, the last one read is returned.
            Do While reader.Read
                GetFootPrintEnvelope = CStr(reader("EnvelopDimensions"))
            Loop
            reader.Close()
        End If
    End Function

    ''' <summary>
    ''' Runs a query on the shared connection and returns its open reader; a failure is passed on
    ''' to the caller. The caller owns the reader and must close it.
    ''' </summary>
    Private Function GetDataReaderReader(ByVal sqlCommandText As String) As OleDbDataReader
        Dim dbcmddatareader As OleDbCommand
        Try
            dbcmddatareader = New OleDbCommand(sqlCommandText, oDatabaseconn)
            Dim dbdatareader As OleDbDataReader
            dbdatareader = dbcmddatareader.ExecuteReader
            GetDataReaderReader = dbdatareader
        Catch ex As Exception
            Throw
        Finally
            dbcmddatareader = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up the library's cavity table from LibraryNameIndex and returns the CavityType stored
    ''' for the cavity in that table.
    ''' </summary>
    Public Function GetCavityType(ByVal LibraryName As String, ByVal CavityName As String) As String
        Dim CavityTableName As String
        Dim sqlCommand As String = "Select CavityDataTableName from" & " " & "LibraryNameIndex" & " " & "where LibraryName = " & "'" & Replace(LibraryName, "'", "''") & "'"
        Dim retValue As String
        CavityTableName = GetStringValueUsingCommandExecuteScalar(sqlCommand)
        If CavityTableName <> String.Empty Then
            sqlCommand = "Select CavityType From " & CavityTableName & " " & "Where CavityName ='" & Replace(CavityName, "'", "''") & "'"
            retValue = GetStringValueUsingCommandExecuteScalar(sqlCommand)
            Return retValue
        End If
        Return String.Empty
    End Function
    'added for lobster-154
    Public Function GetLibraryCodeCavityIndexAndFootPrintIndex(ByVal CavityName As String, ByVal PortApplicationName As String) As String
        ' Builds "LibraryCode;CavityIndex;FootprintIndex;" for the cavity in the first library
        ' that holds it. When the cavity's own PortApplicationName equals the requested one,
        ' ignoring case, the footprint index is -1; for example, code L1 and index 7 give
        ' "L1;7;-1;". Otherwise a footprint cavity gets the FootprintIndex of its matching
        ' footprint row, and every other case returns an empty string.
        Dim CavityTableName As String = ""
        Dim FootPrintTableName As String = ""
        Dim CavityLibraryName As String = ""
        Dim foorPrintIndex As String = "", LibraryCode As String = ""
        Dim CavityIndex As Integer = -1
        GetLibraryCodeCavityIndexAndFootPrintIndex = String.Empty
        If PortApplicationName <> "" And CavityName <> "" Then
            ' Passing LibraryCode as "" rather than Nothing makes FindTableName fill in the code.
            ' The empty CavityLibraryName lets it search all libraries and receive the matching
            ' library's name for the IsFootPrint call below.
            CavityIndex = FindTableName(CavityName, CavityTableName, FootPrintTableName, CavityLibraryName, LibraryCode)
            Dim retPortAppName As String = ""
            If CavityIndex <> -1 Then
                retPortAppName = GetPortApplicationName(CavityName, CavityTableName)
                If retPortAppName.ToUpper = PortApplicationName.ToUpper Then
                    GetLibraryCodeCavityIndexAndFootPrintIndex = LibraryCode & ";" & CStr(CavityIndex) & ";" & "-1" & ";"
                Else
                    If IsFootPrint(CavityLibraryName, CavityName) Then
                        Dim sqlCommand As String
                        Dim sqlReader As OleDbDataReader
                        sqlCommand = "Select FootprintIndex from " & FootPrintTableName & " where PortApplicationName='" & Replace(PortApplicationName, "'", "''") & "'" & " " & " AND CavityIndex=" & CStr(CavityIndex)
                        sqlReader = GetDataReaderReader(sqlCommand)
                        ' With several matching footprint rows the last one wins; with none, the
                        ' result stays empty.
                        Do While sqlReader.Read
                            GetLibraryCodeCavityIndexAndFootPrintIndex = LibraryCode & ";" & CStr(CavityIndex) & ";" & sqlReader("FootprintIndex") & ";"
                        Loop
                        sqlReader.Close()
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Gives the same result format as the two-argument overload, but FindTableName searches only
    ''' the named library. A cavity name that exists in several libraries therefore resolves to this
    ''' library.
    ''' </summary>
    Public Function GetLibraryCodeCavityIndexAndFootPrintIndex(ByVal CavityLibraryName As String, ByVal CavityName As String, ByVal PortApplicationName As String) As String
        Dim CavityTableName As String = ""
        Dim FootPrintTableName As String = ""
        Dim LibraryCode As String = ""
        Dim FootprintIndex As String = ""
        Dim SqlCommand As String = ""
        Dim RetCavityIndex As Integer = -1
        GetLibraryCodeCavityIndexAndFootPrintIndex = String.Empty
        If PortApplicationName <> "" And CavityName <> "" Then
            RetCavityIndex = FindTableName(CavityName, CavityTableName, FootPrintTableName, CavityLibraryName, LibraryCode)
            Dim RetPortAppName As String = ""
            If RetCavityIndex <> -1 Then
                RetPortAppName = GetPortApplicationName(CavityName, CavityTableName)
                If RetPortAppName.ToUpper = PortApplicationName.ToUpper Then
                    GetLibraryCodeCavityIndexAndFootPrintIndex = LibraryCode & ";" & CStr(RetCavityIndex) & ";" & "-1" & ";"
                Else
                    If IsFootPrint(CavityLibraryName, CavityName) Then
                        Dim SqlReader As OleDbDataReader
                        SqlCommand = "Select FootprintIndex from " & FootPrintTableName & " where PortApplicationName='" & Replace(PortApplicationName, "'", "''") & "'" & " " & " AND CavityIndex=" & CStr(RetCavityIndex)
                        SqlReader = GetDataReaderReader(SqlCommand)
                        Do While SqlReader.Read
                            GetLibraryCodeCavityIndexAndFootPrintIndex = LibraryCode & ";" & CStr(RetCavityIndex) & ";" & SqlReader("FootprintIndex") & ";"
                        Loop
                        SqlReader.Close()
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the PortApplicationName of the cavity's row in the given cavity table. If several
    ''' rows match it returns the last one, and if none match it returns an empty string.
    ''' </summary>
    Private Function GetPortApplicationName(ByVal CavityName As String, ByVal CavityTableName As String) As String
        Dim sqlcommand As String
        Dim drReader As OleDbDataReader
        Dim PortApplicationName As String = String.Empty
        sqlcommand = "Select PortApplicationName from " & CavityTableName & " where CavityName = " & "'" & Replace(CavityName, "'", "''") & "'"
        drReader = GetDataReaderReader(sqlcommand)
        Do While drReader.Read
            PortApplicationName = drReader("PortApplicationName")
        Loop
        drReader.Close()
        Return PortApplicationName
    End Function


#Region "methods added for Database upgrade in Vest12"
    ''' <summary>
    ''' Treats the database as upgraded when a query on the OringGrooves table succeeds; any
    ''' exception, such as a missing table, gives False. The count itself is discarded.
    ''' </summary>
    Public Function IsDatabaseUpgraded() As Boolean
        Dim sqlCommand As String = "Select count(*) from OringGrooves"
        Dim cmd As System.Data.OleDb.OleDbCommand
        Try
            cmd = New System.Data.OleDb.OleDbCommand(sqlCommand, oDatabaseconn)
            Dim retObj As Object = cmd.ExecuteScalar
            retObj = Nothing
            Return True
        Catch ex As Exception
            Return False
        Finally
            cmd = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes the O-ring grooves of one cavity and then every undercut whose index the add-on
    ''' helper reports for that cavity. Nothing is done on a database without the OringGrooves
    ''' table. Errors are swallowed, and the helper's connection is closed on every path.
    ''' </summary>
    Private Sub DeleteORingOrUnderCutsAttachedToThisCavity(ByVal LibraryCode As String, ByVal CavityIndex As String)
        Dim msgStrCaption As String = ""
        Dim _CavityAddOn0 As CavityAddOns

        Try
            If IsDatabaseUpgraded() = False Then
                Exit Try
            End If
            'code to delete the Oring grooves       
            _CavityAddOn0 = New CavityAddOns(dbPath, dbUnit)

            _CavityAddOn0.DeleteSingleCavityAllOringGrooves(LibraryCode, CavityIndex)

            'need to find underCuts to delete which are attached to this CavityAddOns
            Dim arrUnderCuts() As String
            ' The undercut indices come back in arrUnderCuts; Nothing or an empty array skips the
            ' delete loop.
            _CavityAddOn0.GetAllUnderCutIndicesForACavity(arrUnderCuts, LibraryCode, CavityIndex)
            If arrUnderCuts IsNot Nothing AndAlso arrUnderCuts.Length > 0 Then
                For i As Int16 = 0 To arrUnderCuts.Length - 1
                    _CavityAddOn0.DeleteUnderCut(arrUnderCuts(i))
                Next
            End If
        Catch e As Exception
        Finally
            If _CavityAddOn0 IsNot Nothing Then
                _CavityAddOn0.CloseConn()
                _CavityAddOn0 = Nothing
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Library-wide version of the cavity cleanup: removes the O-ring grooves of every cavity under
    ''' LibraryCode, then each undercut reported for the library. Unlike the cavity version, a
    ''' failure is rethrown as FileNotFoundException carrying the original message. The Finally
    ''' block closes the helper's connection before the exception leaves.
    ''' </summary>
    Private Sub DeleteORingOrUnderCutsAttachedToThisLibrary(ByVal LibName As String, ByVal CavityName As String, ByVal LibraryCode As String)
        Dim msgStrCaption As String = ""
        Dim _CavityAddOn0 As CavityAddOns

        Try

            If IsDatabaseUpgraded() = False Then
                Exit Try
            End If

            _CavityAddOn0 = New CavityAddOns(dbPath, dbUnit)
            'code to delete the Oring grooves       
            _CavityAddOn0.DeleteLibraryAllCavityOringGrooves(LibraryCode)

            'need to find underCuts to delete which are attached to this CavityAddOns
            Dim arrUnderCuts() As String

            _CavityAddOn0.GetAllUnderCutIndicesForALibrary(arrUnderCuts, LibraryCode)
            If arrUnderCuts IsNot Nothing AndAlso arrUnderCuts.Length > 0 Then
                For i As Int16 = 0 To arrUnderCuts.Length - 1
                    _CavityAddOn0.DeleteUnderCut(arrUnderCuts(i))
                Next
            End If

        Catch e As Exception
            Throw New FileNotFoundException(e.Message)

        Finally

            If _CavityAddOn0 IsNot Nothing Then
                _CavityAddOn0.CloseConn()
                _CavityAddOn0 = Nothing
            End If
        End Try
    End Sub

#End Region


#Region "framework for adding new column if not exist added in villanova 12.4"
    ''' <summary>
    ''' Ensures that LibName's footprint data table has the column ColumnName, returning True when
    ''' the column is there or was added. The column is probed by selecting it for CavityName, and a
    ''' non-Nothing result counts as present. Otherwise ALTER TABLE adds a VARCHAR(200) column
    ''' defaulting to Custom, and an OleDbException during it yields False. An unknown library
    ''' returns False.
    ''' </summary>
    Public Function AddNewColumnIfNotExist(ByVal ColumnName As String, ByVal LibName As String, ByVal CavityName As String) As Boolean
        Dim returnValue As Boolean

        ' Despite its name, this variable holds the footprint data table name read from
        ' LibraryNameIndex.
        Dim CavityTableName As String
        Dim strText As String = "Select FootprintDataTableName from" & " " & "LibraryNameIndex" & " " & "where LibraryName = " & "'" & Replace(LibName, "'", "''") & "'"

        Dim retValue As Object
        CavityTableName = GetStringValueUsingCommandExecuteScalar(strText)
        returnValue = False
        If CavityTableName <> String.Empty Then
            strText = "Select " & QuoteColumnName(ColumnName) & " From " & CavityTableName & " " & "Where CavityName ='" & Replace(CavityName, "'", "''") & "'"
            retValue = GetValueUsingCommandExecuteScalar(strText)
            If retValue IsNot Nothing OrElse ColumnExists(CavityTableName, ColumnName) Then
                Return True
            End If
            'add new column to footprint data table
            If Common_Data.UseSqlConnection = False Then
                strText = "ALTER" & " " & "TABLE" & " " & CavityTableName & " " & "ADD" & " " & QuoteColumnName(ColumnName) & " " & "VARCHAR" & _
                            "(" & "200" & ")" & " " & "NUll Default Custom"
            Else
                strText = "ALTER" & " " & "TABLE" & " " & CavityTableName & " " & "ADD" & " " & QuoteColumnName(ColumnName) & " " & "VARCHAR" & _
                          "(" & "200" & ")" & " " & "NOT NUll Default 'Custom'"
            End If
            Try
                Dim _connupdate As New OleDbCommand(strText, oDatabaseconn)
                _connupdate.ExecuteNonQuery()
                _connupdate = Nothing
                returnValue = True
            Catch ex As OleDbException
                returnValue = False
            End Try
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Wraps a column name in square brackets and doubles any closing bracket so the name stays one
    ''' identifier; for example, a]b becomes [a]]b].
    ''' </summary>
    Private Function QuoteColumnName(ByVal name As String) As String
        Return "[" & Replace(name, "]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Reports whether the connection's schema lists the column in the given table.
    ''' </summary>
    Private Function ColumnExists(ByVal TableName As String, ByVal ColumnName As String) As Boolean
        Dim schema As System.Data.DataTable = oDatabaseconn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, TableName, ColumnName})
        Return schema IsNot Nothing AndAlso schema.Rows.Count > 0
    End Function
#End Region
End Class
'added for Enhancement #2994:Multiple selection support for keying sequence using codes in Cavity Configuration--> the below object is used to store values from DB to apply them back post update of cavity config
Public Class TempDataRow
    ''' <summary>
    ''' Holds three values that default to empty strings; the constructor overwrites all of them.
    ''' </summary>
    Public Property Name As String = String.Empty
    Public Property CavityType As String = String.Empty
    Public Property LibraryName As String = String.Empty
    Public Sub New(ByVal _Name As String, ByVal _CavityType As String, ByVal _LibraryName As String)
        Name = _Name
        CavityType = _CavityType
        LibraryName = _LibraryName
    End Sub
End Class
