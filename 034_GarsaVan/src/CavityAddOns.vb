Imports System.Data.OleDb
Imports VectorAddIn.VESTManifold.VESTMDTools.VESTMDToolsCavities

''' <summary>
''' Gives the rest of the add-in one OleDb connection to the cavity library and wraps every read,
''' insert, update and delete of O-ring grooves, undercuts, slots, their machining steps and the
''' link rows that tie them to cavities. Every member works on the single connection opened by a
''' constructor. Most read and write failures are rethrown as IO.FileNotFoundException with a fixed
''' prefix. Definition deletes rethrow as plain Exception, and the cavity-link deletes swallow
''' errors.
''' </summary>
Public Class CavityAddOns
    Inherits IO.IOException

    ''' <summary>
    ''' The one connection every query, adapter and transaction in the class runs on. Either
    ''' constructor opens it, and it stays open until CloseConn sets it to Nothing. After that,
    ''' every command built on it fails when executed.
    ''' </summary>
    Dim oDatabaseconn As OleDbConnection
    Dim ColumnField As ArrayList
    ''' <summary>
    ''' Holds a transaction only while UpgradeDatabaseTo745 runs; that method's Finally block always
    ''' sets it back to Nothing.
    ''' </summary>
    Dim oTrans As OleDbTransaction
    ''' <summary>
    ''' The path exactly as the caller passed it, before any backslash is appended. In SQL mode it
    ''' is used unchanged as the whole OleDb connection string.
    ''' </summary>
    Dim dbPath As String

    ''' <summary>
    ''' Opens the library for the given unit. In file mode the folder must hold an Inch library
    ''' file, either with the current Common_Data.DBExtension or as .mdb. Finding only the .mdb file
    ''' sets the shared Common_Data.DBExtension to ".mdb" for every later caller. Any failure,
    ''' including a failed Open, reaches the caller as IO.FileNotFoundException carrying only the
    ''' inner message.
    ''' </summary>
    Sub New(ByVal DataBasePath As String, ByVal strUnit As String, ByVal UseSQLDB As Boolean, ByVal SQLDbParam As VESTMDToolsSqlSetting)
        dbPath = DataBasePath
        ' The SqlDataConnection is built before Common_Data.UseSqlConnection is read, so the
        ' branch below sees the shared flag as it stands after that construction.
        Dim sdtConnection As New SqlDataConnection(dbPath, strUnit, UseSQLDB, SQLDbParam, False)
        Try
            If Not Common_Data.UseSqlConnection Then
                ' The folder and file name are joined by plain concatenation, so a trailing
                ' backslash is ensured first: "C:\Lib" becomes "C:\Lib\".
                If Not DataBasePath.EndsWith("\") Then
                    DataBasePath += "\"
                End If

                ''Check Library existence
                If Not My.Computer.FileSystem.FileExists(DataBasePath + "InchVESTMDToolsLibrary" + Common_Data.DBExtension) Then
                    ''check lirary existence for access 2007 native database
                    If Not My.Computer.FileSystem.FileExists(DataBasePath + "InchVESTMDToolsLibrary.mdb") Then
                        ' Existence is judged by the Inch file alone, whatever unit was asked for.
                        ' A folder holding only an MM file is rejected here. A folder with an Inch
                        ' file but no MM file passes this check, and the MM request then depends
                        ' on Open finding the file.
                        Throw New IO.FileNotFoundException("Cavity Library does not exist on specified path.")
                    Else
                        ''Construct General connection string for preference library 2007 native database
                        Common_Data.DBExtension = ".mdb"
                    End If
                End If
                ''Construct General connection string for cavity library 
                If strUnit.ToLower = "Inch".ToLower Then
                    ' Unit matching ignores case, so "inch" or "INCH" picks the Inch file and any
                    ' other text, such as "mm", picks the MM file. Example: folder "C:\Lib\", unit
                    ' "mm" and an extension of ".mdb" give "C:\Lib\MMVESTMDToolsLibrary.mdb".
                    DataBasePath += "InchVESTMDToolsLibrary" + Common_Data.DBExtension
                Else
                    DataBasePath += "MMVESTMDToolsLibrary" + Common_Data.DBExtension
                End If
                ' The ACE OLEDB 12.0 provider opens the chosen file, and the path is placed into
                ' the connection string as is.
                oDatabaseconn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;" _
                                                    & "Data Source=" & DataBasePath + ";")
            Else
                ' In SQL mode the untouched dbPath is the complete OleDb connection string, so no
                ' file check and no unit-based file name apply.
                oDatabaseconn = New OleDbConnection(dbPath)
            End If
            ' Opened once here and kept open. Commands built by the other methods do not open the
            ' connection themselves, so they need it already in this state.
            oDatabaseconn.Open()
        Catch ex As Exception
            ' Wrapping drops the original exception type and stack; only the message survives.
            ' Callers therefore catch FileNotFoundException alike for a missing file, a provider
            ' error and a failed Open.
            Throw New IO.FileNotFoundException(ex.Message)
        End Try
    End Sub

#Region " Constructor "
    ''' <summary>
    ''' Same flow as the other constructor, but SqlDataConnection gets no SQL settings. Whether file
    ''' or SQL mode follows still depends only on the shared Common_Data.UseSqlConnection flag.
    ''' </summary>
    Sub New(ByVal DataBasePath As String, ByVal strUnit As String)
        dbPath = DataBasePath
        Dim sdtConnection As New SqlDataConnection(dbPath, strUnit, False)
        Try
            If Not Common_Data.UseSqlConnection Then
                If Not DataBasePath.EndsWith("\") Then
                    DataBasePath += "\"
                End If

                ''Check Library existence
                If Not My.Computer.FileSystem.FileExists(DataBasePath + "InchVESTMDToolsLibrary" + Common_Data.DBExtension) Then
                    ''check lirary existence for access 2007 native database
                    If Not My.Computer.FileSystem.FileExists(DataBasePath + "InchVESTMDToolsLibrary.mdb") Then
                        Throw New IO.FileNotFoundException("Cavity Library does not exist on specified path.")
                    Else
                        ''Construct General connection string for preference library 2007 native database
                        Common_Data.DBExtension = ".mdb"
                    End If
                End If

                ''Construct General connection string for cavity library 
                If strUnit.ToLower = "Inch".ToLower Then
                    DataBasePath += "InchVESTMDToolsLibrary" + Common_Data.DBExtension
                Else
                    DataBasePath += "MMVESTMDToolsLibrary" + Common_Data.DBExtension
                End If
                oDatabaseconn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;" _
                                                    & "Data Source=" & DataBasePath + ";")
            Else
                ' As in the other constructor, dbPath must already be a full connection string
                ' here, because it is passed to OleDbConnection unchanged.
                oDatabaseconn = New OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New IO.FileNotFoundException(ex.Message)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Only an open connection is closed and disposed; a connection in any other state is just
    ''' dropped. The field becomes Nothing in both cases, so IsConnectionOpen then reports False and
    ''' every later query fails until a new instance is built. Errors during Close or Dispose are
    ''' swallowed.
    ''' </summary>
    Sub CloseConn()
        Try
            If Not oDatabaseconn Is Nothing Then
                If oDatabaseconn.State = ConnectionState.Open Then
                    oDatabaseconn.Close()
                    oDatabaseconn.Dispose()
                End If
                oDatabaseconn = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reports True only when the connection exists and is in the Open state. A closed, broken or
    ''' Nothing connection gives False.
    ''' </summary>
    Function IsConnectionOpen() As Boolean
        Try
            If Not oDatabaseconn Is Nothing Then
                If oDatabaseconn.State = ConnectionState.Open Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Treats the library as upgraded when a count over OringGrooves runs without error. Any error,
    ''' not only a missing table, reads as not upgraded, including a closed connection. Only
    ''' OringGrooves is probed, not the other six tables UpgradeDatabaseTo745 creates. In SQL mode
    ''' no probe runs and True is returned.
    ''' </summary>
    Function IsDatabaseUpgraded() As Boolean
        If Not Common_Data.UseSqlConnection Then
            Dim strSQL As String
            strSQL = "Select count(*) from OringGrooves"
            Dim ocmd As OleDbCommand
            Try
                ocmd = New OleDbCommand(strSQL, oDatabaseconn)
                ' The count itself is not needed; only whether the statement runs matters.
                Dim result = ocmd.ExecuteScalar
                result = Nothing
            Catch ex As Exception
                Return False
            Finally
                ocmd = Nothing
            End Try
        End If
        Return True
    End Function

#Region "Common Function"

    ''' <summary>
    ''' This function accepts a value and try to convert it to a double in culture independent way
    ''' </summary>
    ''' <remarks>culture independent double conversion is necessary to avoid comma and decimal separator mix up</remarks>
    Private Function GetCultureDependentDoubleStringValue(ByVal value) As String
        ' Empty text is returned unchanged, so a blank field stays blank. value.ToString runs
        ' outside the Try, so a Nothing value raises NullReferenceException instead of falling
        ' back. Numeric text is parsed by Double.Parse under the current culture. Because the
        ' function returns String, the Double is turned back into text: "0.250" becomes "0.25"
        ' where the decimal separator is a period.
        If value.ToString = "" Then
            Return value
        Else
            Try
                ' Non-numeric text without a slash still goes to Double.Parse; when that throws,
                ' the Catch returns the text unchanged. Fraction text such as "3/8" is returned
                ' unchanged directly.
                If Not IsNumeric(value.ToString) Then
                    If InStr(value.ToString, "/") = 0 Then
                        Return Double.Parse(value.ToString)
                    Else
                        Return value
                    End If
                End If
                Return Double.Parse(value.ToString)
            Catch ex As Exception
                Return value
            End Try
        End If
    End Function

    ''' <summary>
    ''' Normalises a value for a data row. Nothing, DBNull and text that is empty or only spaces all
    ''' become DBNull.Value. Anything else is stored as given and untrimmed, so "  5 " keeps its
    ''' spaces. RowObject is read for its type before anything else, so it must not be Nothing on
    ''' entry.
    ''' </summary>
    Private Sub CheckNsetValueExistOrNot(ByRef RowObject As Object, ByVal Str As Object, Optional ByVal DoEvaluateStringInDouble As Boolean = False)
        Dim RowObjectType As Type = RowObject.GetType
        If Str Is Nothing Then
            RowObject = DBNull.Value
            Exit Sub
        End If

        If Not IsDBNull(Str) Then
            If Str.ToString.Trim = "" Then
                RowObject = DBNull.Value
            Else
                RowObject = Str
            End If
        Else
            RowObject = DBNull.Value
        End If
    End Sub
    ''' <summary>
    ''' Turns a decimal or fractional dimension into a Double. Empty text yields 0 and plain numbers
    ''' are parsed directly. Mixed fractions use a hyphen between whole and fraction: "1-3/4" gives
    ''' 1 + 3/4 = 1.75, and a plain fraction "3/8" gives 0.375. Nothing in this function catches
    ''' errors, so malformed text surfaces as the parse exception.
    ''' </summary>
    Private Function EvaluateToDouble(ByVal CDia As String) As Double
        Select Case CDia
            Case ""
                Return 0                'Just to return a value
            Case Else
                If IsNumeric(CDia) Then
                    Return (Double.Parse(CDia))
                End If
        End Select

        ' For ordinary text that is neither numeric nor a fraction, Double.Parse throws a
        ' FormatException here. The fraction branches below therefore see text that contains a
        ' slash.
        If Not IsNumeric(CDia) Then
            If InStr(CDia, "/") = 0 Then
                EvaluateToDouble = (Double.Parse(CDia))
            End If
        End If

        Dim Arr() As String

        Dim AA As String, XX As String, YY As String

        If Not IsNumeric(CDia) Then
            Arr = Split(CDia, "-")
            ' Exactly one hyphen means whole-and-fraction form. With no hyphen, or more than one,
            ' the whole text is treated as a plain fraction and split on the slash.
            If UBound(Arr) = 1 Then
                AA = Arr(0)
                Arr = Split(Arr(1), "/")
                XX = Arr(0)
                YY = Arr(1)
                ' Example: "2-5/16" splits into "2" and "5/16", giving 2 + 5/16 = 2.3125.
                Return (Double.Parse(AA) + Double.Parse(XX) / Double.Parse(YY))
            Else
                Arr = Split(CDia, "/")
                XX = Arr(0)
                YY = Arr(1)
                Return (Double.Parse(XX) / Double.Parse(YY))
            End If
        End If
    End Function


#End Region

#Region " Common Functions for multiple use "

    Private Function GetValueUsingCommandExecuteScalar(ByVal sqlCommandText As String, ByVal ParamArray parameterValues() As Object) As Object
        Dim oColumnOrRowCommand As OleDbCommand
        Try
            oColumnOrRowCommand = New OleDbCommand(sqlCommandText, oDatabaseconn)
            For parameterIndex As Integer = 0 To parameterValues.Length - 1
                oColumnOrRowCommand.Parameters.AddWithValue("@p" & parameterIndex, parameterValues(parameterIndex))
            Next
            Return oColumnOrRowCommand.ExecuteScalar
        Catch ex As Exception
            Return Nothing
        Finally
            oColumnOrRowCommand = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps the Nothing of an empty or failed query to String.Empty. A DBNull result goes through
    ''' ToString, which also gives empty text.
    ''' </summary>
    Private Function GetStringValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As String
        Dim result As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        If result Is Nothing Then
            Return String.Empty
        Else
            Return result.ToString
        End If
    End Function

    ''' <summary>
    ''' Backs all the Is...Exist checks. Convert.ToBoolean turns Nothing into False and a numeric
    ''' index into True when it is non-zero, so a found row whose first value is 0 would also read
    ''' as False. A DBNull or text value makes the conversion throw, which is caught and reported as
    ''' False.
    ''' </summary>
    Private Function GetBooleanValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Boolean
        Dim objValue As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            Return Convert.ToBoolean(objValue)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns -1 as the not-found sign used by the Set...MachiningInfo upserts. An empty result, a
    ''' failed query, a DBNull and a value that does not fit an Int32 all give -1, so a stored ID of
    ''' -1 would look the same.
    ''' </summary>
    Private Function GetIntegerValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Integer
        Dim objValue As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            If objValue Is Nothing Then Return -1
            Return Convert.ToInt32(objValue)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Passes its parameter array straight through, so each extra argument binds to the next ?
    ''' marker. The result goes through Convert.ToUInt32 before widening to Long, so only 0 to
    ''' 4294967295 survive. A negative value overflows, is caught and becomes -1, the same value
    ''' that marks no row. Example: a stored OringIndex of 42 returns 42.
    ''' </summary>
    Private Function GetLongValueUsingCommandExecuteScalar(ByVal sqlCommandText As String, ByVal ParamArray parameterValues() As Object) As Long
        Dim objValue As Object = GetValueUsingCommandExecuteScalar(sqlCommandText, parameterValues)
        Try
            If objValue Is Nothing Then Return -1
            Return Convert.ToUInt32(objValue)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader the caller must close, and throws when the query fails. While the
    ''' reader is open the connection is busy with it, so no other command in this class can run
    ''' until it is closed.
    ''' </summary>
    Private Function GetDataReader(ByVal sqlCommandText As String) As OleDbDataReader
        Dim oDataReader As OleDb.OleDbDataReader
        Dim oColumnOrRowCommand As OleDbCommand
        Try
            oColumnOrRowCommand = New OleDbCommand(sqlCommandText, oDatabaseconn)
            oDataReader = oColumnOrRowCommand.ExecuteReader
            Return oDataReader
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oColumnOrRowCommand = Nothing
        End Try
    End Function

#End Region

#Region "CavityOringGroove"

    Function UpdateCavityOringGroove(ByRef CavityOringGroovesInfo As CavityOringGrooveProperty) As Integer
        Dim lRows = -1
        Dim strSQL As String
        strSQL = "Update CavityOringGrooves set OringIndex=? where LibraryCode=? and CavityIndex=? and FootprintIndex=?"
        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@OringIndex", CavityOringGroovesInfo.OringIndex)
            ' DbType is set after each AddWithValue so the provider sends a 32-bit integer
            ' whatever numeric type the property holds.
            oCmd.Parameters.Item("@OringIndex").DbType = DbType.Int32

            oCmd.Parameters.AddWithValue("@LibraryCode", CavityOringGroovesInfo.LibraryCode)
            oCmd.Parameters.Item("@LibraryCode").DbType = DbType.Int32

            oCmd.Parameters.AddWithValue("@CavityIndex", CavityOringGroovesInfo.CavityIndex)
            oCmd.Parameters.Item("@CavityIndex").DbType = DbType.Int32

            oCmd.Parameters.AddWithValue("@FootprintIndex", CavityOringGroovesInfo.FootprintIndex)
            oCmd.Parameters.Item("@FootprintIndex").DbType = DbType.Int32

            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 1 Then
                oCmd.CommandText = "select CavityOringID from CavityOringGrooves where OringIndex=? and LibraryCode=? and CavityIndex=? and FootprintIndex=?"
                lRows = oCmd.ExecuteScalar
            End If
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while updating data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return lRows
    End Function
    Function InsertCavityOringGroove(ByRef CavityOringGroovesInfo As CavityOringGrooveProperty) As Integer

        If GetOringIndexForCavity(CavityOringGroovesInfo.LibraryCode, CavityOringGroovesInfo.CavityIndex, CavityOringGroovesInfo.FootprintIndex) = CavityOringGroovesInfo.OringIndex Then
            Return CInt(GetLongValueUsingCommandExecuteScalar("Select CavityOringID from CavityOringGrooves where LibraryCode=? and CavityIndex=? and FootprintIndex=? and OringIndex=?", CavityOringGroovesInfo.LibraryCode, CavityOringGroovesInfo.CavityIndex, CavityOringGroovesInfo.FootprintIndex, CavityOringGroovesInfo.OringIndex))
        End If

        Dim lRows = -1
        Dim strSQL As String
        strSQL = "Insert into CavityOringGrooves (LibraryCode, CavityIndex, FootprintIndex, OringIndex) values (?, ?, ?, ?)"
        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            ' The values are added in the column order of the INSERT because OleDb matches
            ' parameters to the ? markers by position.
            oCmd.Parameters.AddWithValue("@LibraryCode", CavityOringGroovesInfo.LibraryCode)
            oCmd.Parameters.Item("@LibraryCode").DbType = DbType.Int32
            oCmd.Parameters.AddWithValue("@CavityIndex", CavityOringGroovesInfo.CavityIndex)
            oCmd.Parameters.Item("@CavityIndex").DbType = DbType.Int32
            oCmd.Parameters.AddWithValue("@FootprintIndex", CavityOringGroovesInfo.FootprintIndex)
            oCmd.Parameters.Item("@FootprintIndex").DbType = DbType.Int32
            oCmd.Parameters.AddWithValue("@OringIndex", CavityOringGroovesInfo.OringIndex)
            oCmd.Parameters.Item("@OringIndex").DbType = DbType.Int32
            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 1 Then
                oCmd.CommandText = "select @@identity as CavityOringID"
                lRows = oCmd.ExecuteScalar
            End If
        Catch ex As Exception
            ' Every failure is rethrown as FileNotFoundException with the provider message
            ' appended. This includes a foreign-key rejection when LibraryCode has no
            ' LibraryNameIndex row or OringIndex has no OringGrooves row.
            Throw New IO.FileNotFoundException("Error while updating data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return lRows
    End Function
    ''' <summary>
    ''' Loads every link row into the caller's table. FillSchema first copies the column types and
    ''' primary key. Because of that key, a repeated fill of the same table updates rows by
    ''' CavityOringID instead of adding copies. The adapter is disposed whatever happens, and the
    ''' connection stays open.
    ''' </summary>
    Sub GetAllDistinctCavityOringGrooves(ByRef oOringGroovesDataTable As DataTable)
        Dim strSQL As String
        strSQL = "Select CavityOringID, LibraryCode, CavityIndex, FootprintIndex, OringIndex from CavityOringGrooves"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(oOringGroovesDataTable, SchemaType.Source)
            oDataAdapter.Fill(oOringGroovesDataTable)
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Lists the distinct O-ring indices linked to one cavity footprint, with the integers
    ''' concatenated into the SQL. Omitting FootprintIndex filters on -1, so only rows stored with
    ''' FootprintIndex -1 are found, not rows for every footprint. Example: (3, 17) produces "...
    ''' LibraryCode=3 and CavityIndex = 17 and FootprintIndex = -1".
    ''' </summary>
    Function GetCavityOringGroovesIndicesInDataTable(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, Optional ByVal FootprintIndex As Integer = -1) As DataTable
        Dim dt As New DataTable

        Dim strSQL As String = "Select distinct OringIndex from CavityOringGrooves where LibraryCode=" & LibraryCode & " and CavityIndex = " & CavityIndex & " and FootprintIndex = " & FootprintIndex
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(dt, SchemaType.Source)
            oDataAdapter.Fill(dt)
            Return dt
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Copies the indices into the caller's String array, resized with ReDim Preserve to exactly
    ''' the row count. Three rows give elements 0 to 2, and a longer array passed in is trimmed to
    ''' that length. With no rows the caller's array is left untouched, so it may still be Nothing
    ''' or hold older values.
    ''' </summary>
    Sub GetCavityOringGroovesIndices(ByRef oCavityOringGroovesIndices As String(), ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, Optional ByVal FootprintIndex As Integer = -1)
        Dim dt As DataTable
        dt = GetCavityOringGroovesIndicesInDataTable(LibraryCode, CavityIndex, FootprintIndex)
        Dim rCOuntOringGroove As Integer = dt.Rows.Count

        If rCOuntOringGroove > 0 Then
            ReDim Preserve oCavityOringGroovesIndices(rCOuntOringGroove - 1)

            For index As Integer = 0 To dt.Rows.Count - 1
                ' Each index is stored as text because the target array is String.
                oCavityOringGroovesIndices(index) = dt.Rows(index).Item("OringIndex")
            Next
        End If
        dt = Nothing
    End Sub

    ''' <summary>
    ''' True when any O-ring is linked to this footprint. As with the other lookups, the default -1
    ''' matches only rows stored with that footprint value.
    ''' </summary>
    Function IsOringGrooveExistForCavity(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, Optional ByVal FootprintIndex As Integer = -1) As Boolean
        Dim strSQL As String = "Select distinct OringIndex from CavityOringGrooves where LibraryCode=" & LibraryCode & " and CavityIndex = " & CavityIndex & " and FootprintIndex = " & FootprintIndex
        Return GetBooleanValueUsingCommandExecuteScalar(strSQL)
    End Function

    ''' <summary>
    ''' Ignores footprints, so a link under any footprint of the cavity counts.
    ''' </summary>
    Function IsOringGrooveExistForParentCavity(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer) As Boolean
        Dim strSQL As String = "Select distinct OringIndex from CavityOringGrooves where LibraryCode=" & LibraryCode & " and CavityIndex = " & CavityIndex
        Return GetBooleanValueUsingCommandExecuteScalar(strSQL)
    End Function

    ''' <summary>
    ''' Looks across every link in the library; one row is enough for True.
    ''' </summary>
    Function IsAnyOringGrooveExistForLibrary(ByVal LibraryCode As Integer) As Boolean
        Dim strSQL As String = "Select distinct OringIndex from CavityOringGrooves where LibraryCode=" & LibraryCode
        Return GetBooleanValueUsingCommandExecuteScalar(strSQL)
    End Function

    ''' <summary>
    ''' Returns the first distinct OringIndex for the footprint, or -1 when none exists or the query
    ''' fails. The query has no ORDER BY, so when several O-rings are linked, the database decides
    ''' which one comes first.
    ''' </summary>
    Function GetOringIndexForCavity(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, Optional ByVal FootprintIndex As Integer = -1) As Long
        Dim strSQL As String
        strSQL = "Select distinct OringIndex from CavityOringGrooves where LibraryCode=" & LibraryCode & " and CavityIndex = " & CavityIndex & " and FootprintIndex = " & FootprintIndex
        Return GetLongValueUsingCommandExecuteScalar(strSQL)
    End Function

    ''' <summary>
    ''' Removes one O-ring link from a footprint. The existence check only asks whether the
    ''' footprint has any O-ring, not this one, so the DELETE may still match nothing and give
    ''' False. Only the link row goes; the OringGrooves row is kept, unlike DeleteCavityUnderCut,
    ''' which also deletes the undercut. Every error is swallowed and reported as False.
    ''' </summary>
    Function DeleteCavityOringGroove(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal OringIndex As Integer, Optional ByVal FootprintIndex As Integer = -1) As Boolean
        Dim bAns As Boolean = False
        Try
            Dim bValue As Boolean = IsOringGrooveExistForCavity(LibraryCode, CavityIndex, FootprintIndex)
            If bValue = True Then
                Dim strDeleteQuery As String = "Delete From CavityOringGrooves where LibraryCode = " & LibraryCode & " and CavityIndex = " & CavityIndex & " and OringIndex = " & OringIndex & " and FootprintIndex = " & FootprintIndex
                Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
                Dim iAns As Integer = ocmd.ExecuteNonQuery
                ' The test is one or more because the table allows duplicate link rows, and all of
                ' them match and go at once.
                If iAns >= 1 Then bAns = True
            End If
        Catch ex As Exception

        Finally

        End Try
        Return bAns
    End Function

    ''' <summary>
    ''' Same as the index-based overload but takes the keys from the property object. CavityIndex
    ''' and FootprintIndex are converted with CType for the existence check, while the DELETE
    ''' concatenates the property values as they are.
    ''' </summary>
    Function DeleteCavityOringGroove(ByVal oCavityOGProperty As CavityOringGrooveProperty) As Boolean
        Dim bAns As Boolean = False
        Try
            Dim bValue As Boolean = IsOringGrooveExistForCavity(oCavityOGProperty.LibraryCode, CType(oCavityOGProperty.CavityIndex, Integer), CType(oCavityOGProperty.FootprintIndex, Integer))
            If bValue = True Then
                Dim strDeleteQuery As String = "Delete From CavityOringGrooves where LibraryCode = " & oCavityOGProperty.LibraryCode & " and CavityIndex = " & oCavityOGProperty.CavityIndex & " and OringIndex = " & oCavityOGProperty.OringIndex & " and FootPrintIndex = " & oCavityOGProperty.FootprintIndex
                Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
                Dim iAns As Integer = ocmd.ExecuteNonQuery
                If iAns >= 1 Then bAns = True

            End If
        Catch ex As Exception

        Finally

        End Try

        Return bAns
    End Function

    ''' <summary>
    ''' Deletes all O-ring links of a cavity across every footprint. The number of rows removed is
    ''' not reported and any error is swallowed, so the caller gets no sign of failure. The O-ring
    ''' definitions stay in OringGrooves.
    ''' </summary>
    Sub DeleteSingleCavityAllOringGrooves(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer)
        Dim bAns As Boolean = False
        Try
            Dim strDeleteQuery As String = "Delete From CavityOringGrooves where LibraryCode = " & LibraryCode & " and CavityIndex = " & CavityIndex
            Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
            Dim iAns As Integer = ocmd.ExecuteNonQuery
        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Narrower than DeleteSingleCavityAllOringGrooves: only the given footprint's links go, and
    ''' errors are swallowed the same way.
    ''' </summary>
    Sub DeleteFootprintAllOringGrooves(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal FootprintIndex As Integer)
        Dim bAns As Boolean = False
        Try
            Dim strDeleteQuery As String = "Delete From CavityOringGrooves where LibraryCode = " & LibraryCode & " and CavityIndex = " & CavityIndex & " and FootprintIndex = " & FootprintIndex
            Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
            Dim iAns As Integer = ocmd.ExecuteNonQuery
        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' CavityOringGrooves has a foreign key to LibraryNameIndex. These links must therefore be gone
    ''' before a LibraryNameIndex row with this code can be deleted.
    ''' </summary>
    Sub DeleteLibraryAllCavityOringGrooves(ByVal LibraryCode As Integer)
        Dim bAns As Boolean = False
        Try
            Dim strDeleteQuery As String = "Delete From CavityOringGrooves where LibraryCode = " & LibraryCode
            Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
            Dim iAns As Integer = ocmd.ExecuteNonQuery
        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Removes only the link rows of one cavity. The UnderCuts definitions and their machining
    ''' steps stay, unlike with DeleteCavityUnderCut.
    ''' </summary>
    Sub DeleteSingleCavityAllUnderCuts(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer)
        Dim bAns As Boolean = False
        Try
            Dim strDeleteQuery As String = "Delete From CavityUnderCuts where LibraryCode = " & LibraryCode & " and CavityIndex = " & CavityIndex
            Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
            Dim iAns As Integer = ocmd.ExecuteNonQuery
        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Same SQL as DeleteUnderCutFromCavityUndercuts, but errors are swallowed and nothing is
    ''' returned. The foreign key from CavityUnderCuts to LibraryNameIndex means these rows must go
    ''' before that library row can.
    ''' </summary>
    Sub DeleteLibraryAllCavityUnderCuts(ByVal LibraryCode As Integer)
        Dim bAns As Boolean = False
        Try
            Dim strDeleteQuery As String = "Delete From CavityUnderCuts where LibraryCode = " & LibraryCode
            Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
            Dim iAns As Integer = ocmd.ExecuteNonQuery
        Catch ex As Exception

        Finally

        End Try
    End Sub
#End Region

#Region "CavityUnderCut"
    ''' <summary>
    ''' Removes one undercut from a cavity and then the undercut itself. The existence check is
    ''' filtered by BuiltInUnderCut but the DELETE is not, so a link of either kind with this index
    ''' is removed. DeleteUnderCut runs only when exactly one link row went; it deletes the
    ''' machining steps and then the UnderCuts row. True needs both steps to succeed.
    ''' </summary>
    Function DeleteCavityUnderCut(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal UnderCutIndex As Integer, ByVal BuiltInUnderCut As Boolean) As Boolean
        Dim bAns As Boolean = False
        Try
            Dim bValue As Boolean = IsUnderCutExistForCavity(LibraryCode, CavityIndex, BuiltInUnderCut)
            If bValue = True Then
                Dim strDeleteQuery As String = "Delete From CavityUnderCuts where LibraryCode = " & LibraryCode & " and CavityIndex = " & CavityIndex & " and UnderCutIndex = " & UnderCutIndex
                Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
                Dim iAns As Integer = ocmd.ExecuteNonQuery
                ' The statements are not in one transaction. If DeleteUnderCut throws, for example
                ' because another cavity still links the undercut, the Catch below swallows it and
                ' returns False. By then this link row and the undercut's machining steps are
                ' already deleted.
                If iAns = 1 Then
                    If DeleteUnderCut(UnderCutIndex) Then
                        bAns = True
                    End If

                End If
            End If
        Catch ex As Exception

        Finally

        End Try
        Return bAns
    End Function
    ''' <summary>
    ''' Property-based overload of the same two-step delete; IsBuiltInUnderCut only steers the
    ''' existence check.
    ''' </summary>
    Function DeleteCavityUnderCut(ByVal oUnderCutProperty As CavityUnderCutProperty) As Boolean
        Dim bAns As Boolean = False
        Try

            Dim bValue As Boolean = IsUnderCutExistForCavity(oUnderCutProperty.LibraryCode, CType(oUnderCutProperty.CavityIndex, Integer), CType(oUnderCutProperty.IsBuiltInUnderCut, Boolean))
            If bValue = True Then
                Dim strDeleteQuery As String = "Delete From CavityUnderCuts where LibraryCode = " & oUnderCutProperty.LibraryCode & " and CavityIndex = " & oUnderCutProperty.CavityIndex & " and UnderCutIndex = " & oUnderCutProperty.UnderCutIndex
                Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
                Dim iAns As Integer = ocmd.ExecuteNonQuery
                If iAns = 1 Then
                    If DeleteUnderCut(oUnderCutProperty.UnderCutIndex) Then
                        bAns = True
                    End If

                End If
            End If
        Catch ex As Exception

        Finally

        End Try
        Return bAns
    End Function
    Function InsertCavityUnderCut(ByRef oUnderCut As CavityUnderCutProperty) As Integer
        Dim lRows As Integer = -1
        Dim strSQL As String
        strSQL = "Insert into CavityUnderCuts (LibraryCode, CavityIndex, UnderCutIndex, IsBuiltInUnderCut) values (?,?,?,?)"
        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@LibraryCode", oUnderCut.LibraryCode)
            oCmd.Parameters.Item("@LibraryCode").DbType = DbType.Int32
            oCmd.Parameters.AddWithValue("@CavityIndex", oUnderCut.CavityIndex)
            oCmd.Parameters.Item("@CavityIndex").DbType = DbType.Int32
            oCmd.Parameters.AddWithValue("@UnderCutIndex", oUnderCut.UnderCutIndex)
            oCmd.Parameters.Item("@UnderCutIndex").DbType = DbType.Int32
            oCmd.Parameters.AddWithValue("@IsBuiltInUnderCut", Common_Data.GetBooleanIntegerValue(oUnderCut.IsBuiltInUnderCut))
            oCmd.Parameters.Item("@IsBuiltInUnderCut").DbType = DbType.Boolean
            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 1 Then
                oCmd.CommandText = "select @@identity as CavityUnderCutID"
                lRows = oCmd.ExecuteScalar
            End If
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while updating data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return lRows
    End Function
    ''' <summary>
    ''' Loads all link rows into the caller's table. As with the O-ring version, the primary key
    ''' from FillSchema makes a repeated fill update rows by CavityUnderCutID.
    ''' </summary>
    Sub GetAllDistinctCavityUnderCuts(ByRef oUnderCutsDataTable As DataTable)
        Dim strSQL As String
        strSQL = "Select CavityUnderCutID, LibraryCode, CavityIndex, UnderCutIndex, IsBuiltInUnderCut from CavityUnderCuts"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(oUnderCutsDataTable, SchemaType.Source)
            oDataAdapter.Fill(oUnderCutsDataTable)
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' The built-in flag is written into the SQL through Common_Data.GetBooleanIntegerValue, so the
    ''' built-in and the added undercuts of one cavity are listed separately.
    ''' </summary>
    Function GetCavityUnderCutIndicesInDataTable(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal BuiltInUnderCut As Boolean) As DataTable
        Dim dt As New DataTable
        Dim strSQL As String = "Select distinct UnderCutIndex from CavityUnderCuts where LibraryCode=" & LibraryCode & " and CavityIndex = " & CavityIndex & " and IsBuiltInUnderCut = " & Common_Data.GetBooleanIntegerValue(BuiltInUnderCut)
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(dt, SchemaType.Source)
            oDataAdapter.Fill(dt)
            Return dt
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Function
    ''' <summary>
    ''' True when the cavity has at least one undercut of the requested kind.
    ''' </summary>
    Function IsUnderCutExistForCavity(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal BuiltInUnderCut As Boolean) As Boolean
        Dim strSQL As String = "Select distinct UnderCutIndex from CavityUnderCuts where LibraryCode=" & LibraryCode & " and CavityIndex = " & CavityIndex & " and IsBuiltInUnderCut = " & Common_Data.GetBooleanIntegerValue(BuiltInUnderCut)
        Return GetBooleanValueUsingCommandExecuteScalar(strSQL)
    End Function
    ''' <summary>
    ''' Like IsUnderCutExistForCavity but counts both built-in and added undercuts.
    ''' </summary>
    Function IsAnyTypeOfUnderCutExistForCavity(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer) As Boolean
        Dim strSQL As String = "Select distinct UnderCutIndex from CavityUnderCuts where LibraryCode=" & LibraryCode & " and CavityIndex = " & CavityIndex
        Return GetBooleanValueUsingCommandExecuteScalar(strSQL)
    End Function
    Function IsAnyTypeOfUnderCutExistForLibrary(ByVal LibraryCode As Integer) As Boolean
        Dim strSQL As String = "Select distinct UnderCutIndex from CavityUnderCuts where LibraryCode=" & LibraryCode
        Return GetBooleanValueUsingCommandExecuteScalar(strSQL)
    End Function
    ''' <summary>
    ''' Fills the caller's array the same way as GetCavityOringGroovesIndices. The array is resized
    ''' to the row count, and no rows leaves it as passed.
    ''' </summary>
    Sub GetCavityUnderCutIndices(ByRef oUnderCuts As String(), ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal BuiltInUnderCut As Boolean)
        Dim dt As DataTable
        dt = GetCavityUnderCutIndicesInDataTable(LibraryCode, CavityIndex, BuiltInUnderCut)
        Dim rCOuntUnderCuts As Integer = dt.Rows.Count
        If rCOuntUnderCuts > 0 Then
            ReDim Preserve oUnderCuts(rCOuntUnderCuts - 1)

            For index As Integer = 0 To dt.Rows.Count - 1
                oUnderCuts(index) = dt.Rows(index).Item("UnderCutIndex")
            Next
        End If
        dt = Nothing
    End Sub

    ''' <summary>
    ''' Reader-based variant that ignores the built-in flag. The array grows by one element per row
    ''' with ReDim Preserve, so three rows give lengths 1, 2 and 3 in turn. No rows leaves the
    ''' caller's array as passed. If the query fails, GetDataReader throws FileNotFoundException
    ''' with the provider message. The reader is closed only after the loop, and until then
    ''' the connection can run nothing else.
    ''' </summary>
    Sub GetAllUnderCutIndicesForACavity(ByRef oUnderCuts As String(), ByVal LibraryCode As Integer, ByVal CavityIndex As Integer)
        Dim oDataReader As OleDb.OleDbDataReader
        Dim strSQL As String = "Select distinct UnderCutIndex from CavityUnderCuts where LibraryCode=" & LibraryCode & " and CavityIndex = " & CavityIndex
        oDataReader = GetDataReader(strSQL)
        Dim i As Integer = 0
        Do While (oDataReader.Read)
            ReDim Preserve oUnderCuts(i)
            oUnderCuts(i) = oDataReader.Item("UnderCutIndex")
            i = i + 1
        Loop
        oDataReader.Close()
    End Sub

    ''' <summary>
    ''' Same as GetAllUnderCutIndicesForACavity but for the whole library. DISTINCT makes an
    ''' undercut linked to several cavities appear once.
    ''' </summary>
    Sub GetAllUnderCutIndicesForALibrary(ByRef oUnderCuts As String(), ByVal LibraryCode As Integer)
        Dim oDataReader As OleDb.OleDbDataReader
        Dim strSQL As String = "Select distinct UnderCutIndex from CavityUnderCuts where LibraryCode=" & LibraryCode
        oDataReader = GetDataReader(strSQL)
        Dim i As Integer = 0
        Do While (oDataReader.Read)
            ReDim Preserve oUnderCuts(i)
            oUnderCuts(i) = oDataReader.Item("UnderCutIndex")
            i = i + 1
        Loop
        oDataReader.Close()
    End Sub


    ''' <summary>
    ''' Joins each link to its UnderCuts row to return the dimensions together with the built-in
    ''' flag. The inner join drops any link whose undercut row is missing. DISTINCT merges rows that
    ''' would come out identical, such as duplicate links to one undercut. UnderCutIndex is
    ''' qualified because both tables carry it.
    ''' </summary>
    Function GetCavityUnderCuts(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal BuiltInUnderCut As Boolean) As DataTable
        Dim dt As New DataTable
        Dim strSQL As String = "Select distinct CavityUnderCuts.UnderCutIndex, UnderCutID, UnderCutDiameter, UnderCutDepth, UnderCutHeight, UnderCutCenterOffset, UnderCutRotationAngle, IsBuiltInUnderCut from  CavityUnderCuts Inner Join UnderCuts on CavityUnderCuts.UnderCutIndex = UnderCuts.UnderCutIndex  where CavityUnderCuts.LibraryCode=" & LibraryCode & " and CavityUnderCuts.CavityIndex = " & CavityIndex & " and IsBuiltInUnderCut=" & Common_Data.GetBooleanIntegerValue(BuiltInUnderCut)
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(dt, SchemaType.Source)
            oDataAdapter.Fill(dt)
            Return dt
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Function

#End Region

#Region "Slots"

    ''' <summary>
    ''' Machining steps go first because SlotsMachiningInfo has a foreign key on SlotIndex, and the
    ''' Slots row cannot be deleted while steps point at it. Any failure in either step surfaces as
    ''' one generic Exception about a cavity reference, and the provider's message is dropped.
    ''' </summary>
    Function DeleteSlot(ByVal SlotIndex As Integer) As Boolean
        Dim bAns As Boolean = False
        Try
            DeleteSlotsMachiningInfo(SlotIndex)
            Dim strDeleteQuery As String = "Delete From Slots where SlotIndex = " & SlotIndex
            Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
            Dim iAns As Integer = ocmd.ExecuteNonQuery
            If iAns = 1 Then bAns = True
        Catch ex As Exception
            Throw New Exception("Slot cannot be deleted as it referenced by some cavity")
        End Try
        Return bAns
    End Function
    Function InsertSlot(ByRef oSlotsInfo As SlotProperty) As Integer
        Dim lRows As Integer = -1
        Dim strSQL As String
        strSQL = "Insert into Slots (SlotID, SlotDiameter, SlotDepth, SlotWidth, SlotRotationAngle) values (?, ?, ?, ?, ?)"
        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@SlotID", oSlotsInfo.SlotID)
            If Not Common_Data.UseSqlConnection Then
                oCmd.Parameters.AddWithValue("@SlotDiameter", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotDiameter))
                oCmd.Parameters.AddWithValue("@SlotDepth", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotDepth))
                oCmd.Parameters.AddWithValue("@SlotWidth", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotWidth))
                oCmd.Parameters.AddWithValue("@SlotRotationAngle", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotRotationAngle))
            Else
                oCmd.Parameters.AddWithValue("@SlotDiameter", oSlotsInfo.SlotDiameter)
                oCmd.Parameters.AddWithValue("@SlotDepth", oSlotsInfo.SlotDepth)
                oCmd.Parameters.AddWithValue("@SlotWidth", oSlotsInfo.SlotWidth)
                oCmd.Parameters.AddWithValue("@SlotRotationAngle", oSlotsInfo.SlotRotationAngle)
            End If
            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 1 Then
                oCmd.CommandText = "select @@identity as SlotIndex"
                lRows = oCmd.ExecuteScalar
            End If
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while updating data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return lRows
    End Function
    ''' <summary>
    ''' Loads every slot sorted by SlotID. SlotID is a text column, so "10" sorts before "9".
    ''' </summary>
    Sub GetAllDistinctSlots(ByRef oSlotsDataTable As DataTable)
        Dim strSQL As String
        strSQL = "Select SlotIndex, SlotID, SlotDiameter, SlotDepth, SlotWidth, SlotRotationAngle from Slots Order By SlotID"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(oSlotsDataTable, SchemaType.Source)
            oDataAdapter.Fill(oSlotsDataTable)
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Returns at most one row because SlotIndex is the primary key; the ORDER BY has no effect on
    ''' a single row.
    ''' </summary>
    Function GetSlotInfoInDataTable(ByVal oSlotIndex As Integer) As DataTable
        Dim dt As New DataTable
        Dim strSQL As String
        strSQL = "Select SlotIndex, SlotID, SlotDiameter, SlotDepth, SlotWidth, SlotRotationAngle from Slots where SlotIndex =" & oSlotIndex & " Order By SlotID"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(dt, SchemaType.Source)
            oDataAdapter.Fill(dt)
            Return dt
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads one slot into a SlotProperty. When no row matches, a new SlotProperty with default
    ''' values is returned rather than Nothing, so an unknown index is not signalled by the return
    ''' value.
    ''' </summary>
    Function GetSlotInfo(ByVal oSlotIndex As Integer) As SlotProperty
        Dim dt As New DataTable
        Dim strSQL As String = "Select SlotIndex, SlotID, SlotDiameter, SlotDepth, SlotWidth, SlotRotationAngle from Slots where SlotIndex =" & oSlotIndex
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(dt, SchemaType.Source)
            oDataAdapter.Fill(dt)
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
        Dim oSlotsInfo As New SlotProperty
        If dt.Rows.Count > 0 Then
            oSlotsInfo.SlotIndex = dt.Rows(0).Item("SlotIndex")
            oSlotsInfo.SlotID = dt.Rows(0).Item("SlotID")
            oSlotsInfo.SlotDiameter = dt.Rows(0).Item("SlotDiameter")
            oSlotsInfo.SlotDepth = dt.Rows(0).Item("SlotDepth")
            oSlotsInfo.SlotWidth = dt.Rows(0).Item("SlotWidth")
            oSlotsInfo.SlotRotationAngle = dt.Rows(0).Item("SlotRotationAngle")
        End If
        dt = Nothing
        Return oSlotsInfo
    End Function
    ''' <summary>
    ''' Rewrites all five fields of one slot. SlotIndex goes into the SQL text and the values into
    ''' positional parameters in SET order. As in InsertSlot, SlotID is stored exactly as given.
    ''' Returns False when no row has that index.
    ''' </summary>
    Function UpdateSlot(ByRef oSlotsInfo As SlotProperty, ByVal SlotIndex As Integer) As Boolean
        Dim bAns As Boolean = True
        Dim strSQL As String
        strSQL = "Update Slots set SlotID=?, SlotDiameter=?, SlotDepth=?, SlotWidth=?, SlotRotationAngle=? where SlotIndex=" & SlotIndex
        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@SlotID", oSlotsInfo.SlotID)
            oCmd.Parameters.Item("@SlotID").DbType = DbType.String
            If Not Common_Data.UseSqlConnection Then
                oCmd.Parameters.AddWithValue("@SlotDiameter", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotDiameter))
                oCmd.Parameters.Item("@SlotDiameter").DbType = DbType.Double
                oCmd.Parameters.AddWithValue("@SlotDepth", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotDepth))
                oCmd.Parameters.Item("@SlotDepth").DbType = DbType.Double
                oCmd.Parameters.AddWithValue("@SlotWidth", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotWidth))
                oCmd.Parameters.Item("@SlotWidth").DbType = DbType.Double
                oCmd.Parameters.AddWithValue("@SlotRotationAngle", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotRotationAngle))
                oCmd.Parameters.Item("@SlotRotationAngle").DbType = DbType.Double
            Else
                oCmd.Parameters.AddWithValue("@SlotDiameter", oSlotsInfo.SlotDiameter)
                oCmd.Parameters.Item("@SlotDiameter").DbType = DbType.Double
                oCmd.Parameters.AddWithValue("@SlotDepth", oSlotsInfo.SlotDepth)
                oCmd.Parameters.Item("@SlotDepth").DbType = DbType.Double
                oCmd.Parameters.AddWithValue("@SlotWidth", oSlotsInfo.SlotWidth)
                oCmd.Parameters.Item("@SlotWidth").DbType = DbType.Double
                oCmd.Parameters.AddWithValue("@SlotRotationAngle", oSlotsInfo.SlotRotationAngle)
                oCmd.Parameters.Item("@SlotRotationAngle").DbType = DbType.Double
            End If

            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 0 Then
                bAns = False
            End If
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while updating data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return bAns
    End Function
    ''' <summary>
    ''' True when a Slots row with this index exists; the same non-zero rule as the other Is...Exist
    ''' checks applies.
    ''' </summary>
    Function IsSlotExist(ByVal SlotIndex As Integer) As Boolean
        Dim strSQL As String = "Select distinct SlotIndex from Slots where SlotIndex=" & SlotIndex
        Return GetBooleanValueUsingCommandExecuteScalar(strSQL)
    End Function
#End Region

#Region "UnderCut"

    ''' <summary>
    ''' Machining steps are deleted first because UnderCutsMachiningInfo has a foreign key on
    ''' UnderCutIndex. An undercut that any CavityUnderCuts row still references is refused with a
    ''' generic Exception before its machining steps are deleted.
    ''' Returns True only when exactly one row was removed.
    ''' </summary>
    Function DeleteUnderCut(ByVal UnderCutIndex As Integer) As Boolean
        Dim bAns As Boolean = False
        Try
            If GetIntegerValueUsingCommandExecuteScalar("Select count(*) from CavityUnderCuts where UnderCutIndex = " & UnderCutIndex) > 0 Then
                Throw New Exception("UnderCut cannot be deleted as it referenced by a Cavity.")
            End If
            DeleteUnderCutsMachiningInfo(UnderCutIndex)
            Dim strDeleteQuery As String = "Delete From UnderCuts where UnderCutIndex = " & UnderCutIndex
            Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
            Dim iAns As Integer = ocmd.ExecuteNonQuery
            If iAns = 1 Then bAns = True
        Catch ex As Exception
            Throw New Exception("UnderCut cannot be deleted as it referenced by a Cavity.")
        End Try
        Return bAns
    End Function
    ''' <summary>
    ''' Deletes every cavity link of the library, not a single undercut, and the UnderCuts rows
    ''' stay. True when at least one row went. Failures become a generic Exception.
    ''' </summary>
    Function DeleteUnderCutFromCavityUndercuts(ByVal LibraryCodeIndex As Integer) As Boolean
        Dim bAns As Boolean = False
        Try
            Dim strDeleteQuery As String = "Delete From CavityUnderCuts where LibraryCode = " & LibraryCodeIndex
            Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
            Dim iAns As Integer = ocmd.ExecuteNonQuery
            If iAns >= 1 Then bAns = True
        Catch ex As Exception
            Throw New Exception("UnderCut cannot be deleted.")
        End Try
        Return bAns
    End Function

    ''' <summary>
    ''' True when an UnderCuts row with this index exists.
    ''' </summary>
    Function IsUnderCutExist(ByVal UnderCutIndex As Integer) As Boolean
        Dim dt As New DataTable
        Dim strSQL As String = "Select distinct UnderCutIndex from UnderCuts where UnderCutIndex=" & UnderCutIndex
        Return GetBooleanValueUsingCommandExecuteScalar(strSQL)
    End Function

    Function InsertUnderCut(ByRef oUnderCutsInfo As UnderCutProperty) As Integer
        Dim lRows As Integer = -1
        Dim strSQL As String
        strSQL = "Insert into UnderCuts (UnderCutID, UnderCutDiameter, UnderCutDepth, UnderCutHeight, UnderCutCenterOffset, UnderCutRotationAngle) " & _
        " values (?, ?, ?, ?, ?, ?)"
        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@UnderCutID", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutID))
            oCmd.Parameters.Item("@UnderCutID").DbType = DbType.String
            oCmd.Parameters.AddWithValue("@UnderCutDiameter", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutDiameter))
            oCmd.Parameters.Item("@UnderCutDiameter").DbType = DbType.Double

            oCmd.Parameters.AddWithValue("@UnderCutDepth", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutDepth))
            oCmd.Parameters.Item("@UnderCutDepth").DbType = DbType.Double

            oCmd.Parameters.AddWithValue("@UnderCutHeight", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutHeight))
            oCmd.Parameters.Item("@UnderCutHeight").DbType = DbType.Double

            oCmd.Parameters.AddWithValue("@UnderCutCenterOffset", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutCenterOffset))
            oCmd.Parameters.Item("@UnderCutCenterOffset").DbType = DbType.Double

            oCmd.Parameters.AddWithValue("@UnderCutRotationAngle", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutRotationAngle))
            oCmd.Parameters.Item("@UnderCutRotationAngle").DbType = DbType.Double

            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 1 Then
                oCmd.CommandText = "select @@identity as UnderCutIndex"
                lRows = oCmd.ExecuteScalar
            End If
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while updating data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return lRows
    End Function

    ''' <summary>
    ''' Lists all undercuts sorted by UnderCutID, which sorts as text.
    ''' </summary>
    Sub GetAllDistinctUnderCuts(ByRef oUnderCutsDataTable As DataTable)
        Dim strSQL As String
        strSQL = "Select UnderCutIndex, UnderCutID, UnderCutDiameter, UnderCutDepth, UnderCutHeight, UnderCutCenterOffset, UnderCutRotationAngle from UnderCuts Order By UnderCutID"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(oUnderCutsDataTable, SchemaType.Source)
            oDataAdapter.Fill(oUnderCutsDataTable)
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns at most one row, because UnderCutIndex is the primary key.
    ''' </summary>
    Function GetUnderCutInfoInDataTable(ByVal oUnderCutIndex As Integer) As DataTable
        Dim dt As New DataTable
        Dim strSQL As String
        strSQL = "Select UnderCutIndex, UnderCutID, UnderCutDiameter, UnderCutDepth, UnderCutHeight, UnderCutCenterOffset, UnderCutRotationAngle from UnderCuts where UnderCutIndex =" & oUnderCutIndex & " Order By UnderCutID"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(dt, SchemaType.Source)
            oDataAdapter.Fill(dt)
            Return dt
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same defaults-on-miss behaviour as GetSlotInfo: an unknown index returns a fresh
    ''' UnderCutProperty rather than Nothing.
    ''' </summary>
    Function GetUnderCutInfo(ByVal oUnderCutIndex As Integer) As UnderCutProperty
        Dim dt As New DataTable
        Dim strSQL As String
        strSQL = "Select UnderCutIndex, UnderCutID, UnderCutDiameter, UnderCutDepth, UnderCutHeight, UnderCutCenterOffset, UnderCutRotationAngle from UnderCuts where UnderCutIndex =" & oUnderCutIndex & " Order By UnderCutID"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)

        Try
            oDataAdapter.FillSchema(dt, SchemaType.Source)
            oDataAdapter.Fill(dt)
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try

        Dim oUnderCutsInfo As New UnderCutProperty
        If dt.Rows.Count > 0 Then
            oUnderCutsInfo.UnderCutIndex = dt.Rows(0).Item("UnderCutIndex")
            oUnderCutsInfo.UnderCutID = dt.Rows(0).Item("UnderCutID")
            oUnderCutsInfo.UnderCutDiameter = dt.Rows(0).Item("UnderCutDiameter")
            oUnderCutsInfo.UnderCutDepth = dt.Rows(0).Item("UnderCutDepth")
            oUnderCutsInfo.UnderCutHeight = dt.Rows(0).Item("UnderCutHeight")
            oUnderCutsInfo.UnderCutCenterOffset = dt.Rows(0).Item("UnderCutCenterOffset")
            oUnderCutsInfo.UnderCutRotationAngle = dt.Rows(0).Item("UnderCutRotationAngle")

        End If
        dt = Nothing
        Return oUnderCutsInfo
    End Function

    ''' <summary>
    ''' Sets the built-in flag on every CavityUnderCuts row that uses this undercut, in every cavity
    ''' and library, not on a single link. Returns False only when no link row uses the index.
    ''' </summary>
    Function UpdateCvaityUnderCut(ByVal UnderCutIndex As Integer, ByVal IsBuiltInUC As Boolean) As Boolean
        Dim bAns As Boolean = True
        Dim strSQL As String
        strSQL = "Update CavityUnderCuts set IsBuiltInUnderCut = ? where UnderCutIndex=" & UnderCutIndex
        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@IsBuiltInUnderCut", Common_Data.GetBooleanIntegerValue(IsBuiltInUC))
            oCmd.Parameters.Item("@IsBuiltInUnderCut").DbType = DbType.Boolean
            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 0 Then
                bAns = False
            End If
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while updating data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return bAns
    End Function

    ''' <summary>
    ''' Same value conversion as InsertUnderCut. The parameters follow the SET order, and
    ''' UnderCutIndex goes into the SQL text. Returns False when no row has that index.
    ''' </summary>
    Function UpdateUnderCut(ByRef oUnderCutsInfo As UnderCutProperty, ByVal UnderCutIndex As Integer) As Boolean
        Dim bAns As Boolean = True
        Dim strSQL As String
        strSQL = "Update UnderCuts set UnderCutID = ?, UnderCutDiameter = ?, UnderCutDepth=?, UnderCutHeight =?, UnderCutCenterOffset = ?, UnderCutRotationAngle =? where UnderCutIndex=" & UnderCutIndex
        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@UnderCutID", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutID))
            oCmd.Parameters.Item("@UnderCutID").DbType = DbType.String

            oCmd.Parameters.AddWithValue("@UnderCutDiameter", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutDiameter))
            oCmd.Parameters.Item("@UnderCutDiameter").DbType = DbType.Double

            oCmd.Parameters.AddWithValue("@UnderCutDepth", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutDepth))
            oCmd.Parameters.Item("@UnderCutDepth").DbType = DbType.Double

            oCmd.Parameters.AddWithValue("@UnderCutHeight", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutHeight))
            oCmd.Parameters.Item("@UnderCutHeight").DbType = DbType.Double

            oCmd.Parameters.AddWithValue("@UnderCutCenterOffset", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutCenterOffset))
            oCmd.Parameters.Item("@UnderCutCenterOffset").DbType = DbType.Double

            oCmd.Parameters.AddWithValue("@UnderCutRotationAngle", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutRotationAngle))
            oCmd.Parameters.Item("@UnderCutRotationAngle").DbType = DbType.Double

            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 0 Then
                bAns = False
            End If
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while updating data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return bAns
    End Function

#End Region

#Region "O-Ring Grooves"

    ''' <summary>
    ''' Machining steps go first because ORingMachiningInfo has a foreign key on OringIndex. An
    ''' O-ring that CavityOringGrooves still links is refused with a generic Exception before the
    ''' steps are deleted.
    ''' </summary>
    Function DeleteOringGroove(ByVal OringIndex As Integer) As Boolean
        Dim bAns As Boolean = False
        Try
            If GetIntegerValueUsingCommandExecuteScalar("Select count(*) from CavityOringGrooves where OringIndex = " & OringIndex) > 0 Then
                Throw New Exception("O-ring cannot be deleted as it referenced by a cavity.")
            End If
            DeleteOringMachiningInfo(OringIndex)
            Dim strDeleteQuery As String = "Delete From OringGrooves where OringIndex = " & OringIndex
            Dim ocmd As OleDbCommand = New OleDbCommand(strDeleteQuery, oDatabaseconn)
            Dim iAns As Integer = ocmd.ExecuteNonQuery
            If iAns = 1 Then bAns = True
        Catch ex As Exception
            Throw New Exception("O-ring cannot be deleted as it referenced by a cavity.")
        End Try
        Return bAns
    End Function

    ''' <summary>
    ''' True when an OringGrooves row with this index exists.
    ''' </summary>
    Function IsOringGrooveIndexExist(ByVal OringIndex As Integer) As Boolean
        Dim dt As New DataTable
        Dim strSQL As String = "Select distinct OringIndex from OringGrooves where OringIndex=" & OringIndex
        Return GetBooleanValueUsingCommandExecuteScalar(strSQL)
    End Function

    Function GetOringIndexIfOringGrooveDashNumberExist(ByVal DashNumber As String, ByVal IsCounterBore As Boolean) As Long
        Dim dt As New DataTable
        Dim strSQL As String = "Select distinct OringIndex from OringGrooves where DashNumber=? and IsCounterBore=" & Common_Data.GetBooleanIntegerValue(IsCounterBore)
        Return GetLongValueUsingCommandExecuteScalar(strSQL, DashNumber)
    End Function

    Function InsertOringGrooves(ByRef oOringGroovesInfo As OringGrooveProperty) As Integer
        Dim lRows As Integer = -1

        lRows = GetOringIndexIfOringGrooveDashNumberExist(oOringGroovesInfo.DashNumber, oOringGroovesInfo.IsCounterBore)
        If lRows = -1 Then
            Dim strSQL As String
            strSQL = "Insert into OringGrooves (IsCounterBore, DashNumber, OringInnerDia, OringOuterDia, OringWidth, GrooveWidth, GrooveLength, GrooveRadius, GrooveOuterDia)" & _
            "values (?, ?, ?, ?, ?, ?, ?, ?, ?)"
            Try
                Dim oCmd As OleDbCommand
                oCmd = New OleDbCommand(strSQL, oDatabaseconn)
                oCmd.Parameters.AddWithValue("@IsCounterBore", Common_Data.GetBooleanIntegerValue(oOringGroovesInfo.IsCounterBore))
                oCmd.Parameters.Item("@IsCounterBore").DbType = DbType.Boolean
                ' Dimensions are sent as text because OringGrooves stores them in Text(20)
                ' columns. Fractions such as "3/32" are therefore kept exactly as typed, unlike
                ' the Double columns of UnderCuts and Slots.
                oCmd.Parameters.AddWithValue("@DashNumber", oOringGroovesInfo.DashNumber)
                oCmd.Parameters.Item("@DashNumber").DbType = DbType.String
                oCmd.Parameters.AddWithValue("@OringInnerDia", oOringGroovesInfo.OringInnerDia)
                oCmd.Parameters.Item("@OringInnerDia").DbType = DbType.String
                oCmd.Parameters.AddWithValue("@OringOuterDia", oOringGroovesInfo.OringOuterDia)
                oCmd.Parameters.Item("@OringOuterDia").DbType = DbType.String
                oCmd.Parameters.AddWithValue("@OringWidth", oOringGroovesInfo.OringWidth)
                oCmd.Parameters.Item("@OringWidth").DbType = DbType.String
                oCmd.Parameters.AddWithValue("@GrooveWidth", oOringGroovesInfo.GrooveWidth)
                oCmd.Parameters.Item("@GrooveWidth").DbType = DbType.String
                oCmd.Parameters.AddWithValue("@GrooveLength", oOringGroovesInfo.GrooveLength)
                oCmd.Parameters.Item("@GrooveLength").DbType = DbType.String
                oCmd.Parameters.AddWithValue("@GrooveRadius", oOringGroovesInfo.GrooveRadius)
                oCmd.Parameters.Item("@GrooveRadius").DbType = DbType.String
                oCmd.Parameters.AddWithValue("@GrooveOuterDia", oOringGroovesInfo.GrooveOuterDia)
                oCmd.Parameters.Item("@GrooveOuterDia").DbType = DbType.String
                Dim lResult As Integer = oCmd.ExecuteNonQuery
                If lResult = 1 Then
                    oCmd.CommandText = "select @@identity as OringIndex"
                    lRows = oCmd.ExecuteScalar
                End If
            Catch ex As Exception
                Throw New IO.FileNotFoundException("Error while updating data in Cavity Library." & vbCrLf & ex.Message)
            End Try
        End If
        Return lRows

    End Function

    ''' <summary>
    ''' Sorted by DashNumber, a text column, so "100" comes before "12".
    ''' </summary>
    Sub GetAllDistinctOringGrooves(ByRef oOringsDataTable As DataTable)
        Dim strSQL As String
        strSQL = "Select OringIndex, IsCounterBore, DashNumber, OringInnerDia, OringOuterDia, OringWidth, GrooveWidth, GrooveLength, GrooveRadius, GrooveOuterDia from OringGrooves Order by DashNumber"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(oOringsDataTable, SchemaType.Source)
            oDataAdapter.Fill(oOringsDataTable)
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Sub

    Function GetOringGrooveInfoInDataTable(ByVal oOringIndex As Integer) As DataTable
        Dim dt As New DataTable
        Dim strSQL As String
        strSQL = "Select OringIndex, IsCounterBore, DashNumber, OringInnerDia, OringOuterDia, OringWidth, GrooveWidth, GrooveLength, GrooveRadius, GrooveOuterDia from OringGrooves where OringIndex =" & oOringIndex & " Order by DashNumber"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(dt, SchemaType.Source)
            oDataAdapter.Fill(dt)
            Return dt
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each column is cast with CType to its property type. An unknown index returns a fresh
    ''' OringGrooveProperty with default values.
    ''' </summary>
    Function GetOringGrooveInfo(ByVal oOringIndex As Integer) As OringGrooveProperty
        Dim dt As New DataTable
        Dim strSQL As String
        strSQL = "Select OringIndex, IsCounterBore, DashNumber, OringInnerDia, OringOuterDia, OringWidth, GrooveWidth, GrooveLength, GrooveRadius, GrooveOuterDia from OringGrooves where OringIndex =" & oOringIndex & " Order by DashNumber"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(dt, SchemaType.Source)
            oDataAdapter.Fill(dt)
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
        Dim oOringsInfo As New OringGrooveProperty
        If dt.Rows.Count > 0 Then
            oOringsInfo.OringIndex = CType(dt.Rows(0).Item("OringIndex"), Long)
            oOringsInfo.DashNumber = CType(dt.Rows(0).Item("DashNumber"), String)
            oOringsInfo.IsCounterBore = CType(dt.Rows(0).Item("IsCounterBore"), Boolean)
            oOringsInfo.OringInnerDia = CType(dt.Rows(0).Item("OringInnerDia"), String)
            oOringsInfo.OringOuterDia = CType(dt.Rows(0).Item("OringOuterDia"), String)
            oOringsInfo.OringWidth = CType(dt.Rows(0).Item("OringWidth"), String)
            oOringsInfo.GrooveWidth = CType(dt.Rows(0).Item("GrooveWidth"), String)
            oOringsInfo.GrooveLength = CType(dt.Rows(0).Item("GrooveLength"), String)
            oOringsInfo.GrooveRadius = CType(dt.Rows(0).Item("GrooveRadius"), String)
            oOringsInfo.GrooveOuterDia = CType(dt.Rows(0).Item("GrooveOuterDia"), String)


        End If
        dt = Nothing
        Return oOringsInfo
    End Function

    ''' <summary>
    ''' Rewrites every field, the dash number included, without the duplicate check
    ''' InsertOringGrooves makes. Two rows can therefore end up with the same dash number and flag.
    ''' Returns False when no row has the index.
    ''' </summary>
    Function UpdateOringGrooves(ByRef oOringGroovesInfo As OringGrooveProperty, ByVal OringIndex As Integer) As Boolean
        Dim bAns As Boolean = True
        Dim strSQL As String
        strSQL = "Update OringGrooves set IsCounterBore=?, DashNumber=?, OringInnerDia=?, OringOuterDia=?, OringWidth=?, " & _
                " GrooveWidth=?, GrooveLength=?, GrooveRadius=?, GrooveOuterDia=? where OringIndex=" & OringIndex
        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@IsCounterBore", Common_Data.GetBooleanIntegerValue(oOringGroovesInfo.IsCounterBore))
            oCmd.Parameters.Item("@IsCounterBore").DbType = DbType.Boolean
            oCmd.Parameters.AddWithValue("@DashNumber", oOringGroovesInfo.DashNumber)
            oCmd.Parameters.Item("@DashNumber").DbType = DbType.String
            oCmd.Parameters.AddWithValue("@OringInnerDia", oOringGroovesInfo.OringInnerDia)
            oCmd.Parameters.Item("@OringInnerDia").DbType = DbType.String
            oCmd.Parameters.AddWithValue("@OringOuterDia", oOringGroovesInfo.OringOuterDia)
            oCmd.Parameters.Item("@OringOuterDia").DbType = DbType.String
            oCmd.Parameters.AddWithValue("@OringWidth", oOringGroovesInfo.OringWidth)
            oCmd.Parameters.Item("@OringWidth").DbType = DbType.String
            oCmd.Parameters.AddWithValue("@GrooveWidth", oOringGroovesInfo.GrooveWidth)
            oCmd.Parameters.Item("@GrooveWidth").DbType = DbType.String
            oCmd.Parameters.AddWithValue("@GrooveLength", oOringGroovesInfo.GrooveLength)
            oCmd.Parameters.Item("@GrooveLength").DbType = DbType.String
            oCmd.Parameters.AddWithValue("@GrooveRadius", oOringGroovesInfo.GrooveRadius)
            oCmd.Parameters.Item("@GrooveRadius").DbType = DbType.String
            oCmd.Parameters.AddWithValue("@GrooveOuterDia", oOringGroovesInfo.GrooveOuterDia)
            oCmd.Parameters.Item("@GrooveOuterDia").DbType = DbType.String
            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 0 Then
                bAns = False
            End If
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while updating data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return bAns
    End Function

#End Region

#Region " Oring Machine info "
    ''' <summary>
    ''' Removes all machining steps of one O-ring, whether there are none or many, and returns True
    ''' whenever the DELETE runs. Any error becomes a generic Exception with a fixed message.
    ''' </summary>
    Function DeleteOringMachiningInfo(ByVal OringIndex As Long) As Boolean
        Try
            Dim oCmd As OleDbCommand
            Dim strCommand As String = "Delete from OringMachiningInfo where OringIndex=" & OringIndex

            oCmd = New OleDbCommand(strCommand, oDatabaseconn)
            Dim i As Integer = oCmd.ExecuteNonQuery
            oCmd = Nothing
            Return True
        Catch ex As Exception
            Throw New Exception("OringMachiningInfo cannot be deleted as it referenced by an O-ring.")
        End Try
    End Function
    ''' <summary>
    ''' Steps come back ordered by MachiningIndex. The table is created as ORingMachiningInfo, and
    ''' because Access table names are not case-sensitive, OringMachiningInfo finds it.
    ''' </summary>
    Sub GetOringMachiningInfo(ByRef oOringMachiningInfoDataTable As DataTable, ByVal oOringIndex As Long)
        Dim strSQL As String
        strSQL = "Select MachiningInfoID, OringIndex, MachiningIndex, MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth from OringMachiningInfo where OringIndex = " & oOringIndex & " Order by MachiningIndex"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        Try
            oDataAdapter.FillSchema(oOringMachiningInfoDataTable, SchemaType.Source)
            oDataAdapter.Fill(oOringMachiningInfoDataTable)
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Upserts each step, keyed on OringIndex plus MachiningIndex. The ID lookup gives -1 for a
    ''' missing step, which is then inserted; any other value leads to an update. A failed lookup
    ''' also reads as -1 and leads to an insert. Stored steps that are absent from the array are
    ''' left alone.
    ''' </summary>
    Function SetOringMachiningInfo(ByRef oOringMachiningInfo() As OringMachiningInfoProperty) As Boolean
        For Index As Integer = 0 To oOringMachiningInfo.Length - 1
            Dim strCommand As String = "Select MachiningInfoID from OringMachiningInfo where OringIndex=" & oOringMachiningInfo(Index).OringIndex & " and MachiningIndex =" & oOringMachiningInfo(Index).MachiningIndex
            Dim lValue As Integer = GetIntegerValueUsingCommandExecuteScalar(strCommand)
            If lValue = -1 Then
                InsertOringMachiningInfo(oOringMachiningInfo(Index))
            Else
                UpdateOringMachiningInfo(oOringMachiningInfo(Index))
            End If
        Next
        ' An insert or update error throws out of the loop and leaves the earlier steps written,
        ' so reaching this line means every element was processed.
        Return True
    End Function

    ''' <summary>
    ''' Parameters follow marker order: the four SET values first, then OringIndex and
    ''' MachiningIndex for the WHERE. No DbType is set, so each type is inferred from the property
    ''' value.
    ''' </summary>
    Private Function UpdateOringMachiningInfo(ByRef oOringMachiningInfo As OringMachiningInfoProperty) As Boolean
        Dim bAns As Boolean = False
        Dim strSQL As String
        strSQL = "Update OringMachiningInfo set MachiningOperation=?, MachiningToolName=?, MachiningDiameter=?, MachiningDepth=?  " & _
        "where OringIndex=? and MachiningIndex=?"

        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@MachiningOperation", oOringMachiningInfo.MachiningOperation)
            oCmd.Parameters.AddWithValue("@MachiningToolName", oOringMachiningInfo.MachiningToolName)
            oCmd.Parameters.AddWithValue("@MachiningDiameter", oOringMachiningInfo.MachiningDiameter)
            oCmd.Parameters.AddWithValue("@MachiningDepth", oOringMachiningInfo.MachiningDepth)
            oCmd.Parameters.AddWithValue("@OringIndex", oOringMachiningInfo.OringIndex)
            oCmd.Parameters.AddWithValue("@MachiningIndex", oOringMachiningInfo.MachiningIndex)
            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 1 Then bAns = True
            oCmd = Nothing
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while updating data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return bAns
    End Function
    ''' <summary>
    ''' Adds one step and returns True only when the provider reports one row inserted.
    ''' </summary>
    Private Function InsertOringMachiningInfo(ByRef oOringMachiningInfo As OringMachiningInfoProperty) As Boolean
        Dim bAns As Boolean = False
        Dim strSQL As String
        strSQL = "Insert into OringMachiningInfo (OringIndex, MachiningIndex, MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth) " & _
        " values (?,?,?,?,?,?)"
        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@OringIndex", oOringMachiningInfo.OringIndex)
            oCmd.Parameters.AddWithValue("@MachiningIndex", oOringMachiningInfo.MachiningIndex)
            oCmd.Parameters.AddWithValue("@MachiningOperation", oOringMachiningInfo.MachiningOperation)
            oCmd.Parameters.AddWithValue("@MachiningToolName", oOringMachiningInfo.MachiningToolName)
            oCmd.Parameters.AddWithValue("@MachiningDiameter", oOringMachiningInfo.MachiningDiameter)
            oCmd.Parameters.AddWithValue("@MachiningDepth", oOringMachiningInfo.MachiningDepth)
            Dim lResult As Integer = oCmd.ExecuteNonQuery

            If lResult = 1 Then bAns = True
            oCmd = Nothing
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while inserting data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return bAns
    End Function

    ''' <summary>
    ''' Flattens machining rows into one String array with seven slots per row: ID, the second
    ''' column, MachiningIndex, operation, tool name, diameter and depth. Row n fills 7n to 7n+6, so
    ''' row 1 fills 7 to 13.
    ''' </summary>
    Private Function GetMachineInfo(ByVal oDataTable As DataTable)
        Dim RowToFill As Integer = 0
        Dim MachineInfoID As String
        Dim MachineType As String
        ' Counts the rows with a MachiningOperation to size the array.
        For RowNumber As Integer = 0 To oDataTable.Rows.Count - 1
            If Not oDataTable.Rows(RowNumber).Item("MachiningOperation") Is Nothing Then
                If (Not IsDBNull(oDataTable.Rows(RowNumber).Item("MachiningOperation"))) And (oDataTable.Rows(RowNumber).Item("MachiningOperation") <> String.Empty) Then
                    RowToFill = RowToFill + 1
                End If
            End If
        Next
        Dim content As String()
        ' ReDim takes an upper bound, so 2 counted rows give bounds 0 to 14: fifteen elements, the
        ' last one never filled.
        ReDim content(7 * RowToFill)
        For RowNumber As Integer = 0 To RowToFill - 1
            If Not oDataTable.Rows(RowNumber).Item("MachiningInfoID") Is Nothing Then
                content(7 * RowNumber) = oDataTable.Rows(RowNumber).Item("MachiningInfoID")
            Else
                content(7 * RowNumber) = "-1"
            End If
            ' Item(1) is read by position, so the same code serves the O-ring, undercut and slot
            ' tables that the Get...MachiningInfo methods fill. In those tables the second
            ' selected column is OringIndex, UnderCutIndex or SlotIndex.
            If Not oDataTable.Rows(RowNumber).Item(1) Is Nothing Then
                content(7 * RowNumber + 1) = oDataTable.Rows(RowNumber).Item(1)
            Else
                content(7 * RowNumber + 1) = ""
            End If
            If Not oDataTable.Rows(RowNumber).Item("MachiningIndex") Is Nothing Then
                content(7 * RowNumber + 2) = oDataTable.Rows(RowNumber).Item("MachiningIndex")
            Else
                content(7 * RowNumber + 2) = ""
            End If
            If Not oDataTable.Rows(RowNumber).Item("MachiningOperation") Is Nothing Then
                content(7 * RowNumber + 3) = oDataTable.Rows(RowNumber).Item("MachiningOperation")
            Else
                content(7 * RowNumber + 3) = ""
            End If
            If Not oDataTable.Rows(RowNumber).Item("MachiningToolName") Is Nothing Then
                content(7 * RowNumber + 4) = oDataTable.Rows(RowNumber).Item("MachiningToolName")
            Else
                content(7 * RowNumber + 4) = ""
            End If
            If Not oDataTable.Rows(RowNumber).Item("MachiningDiameter") Is Nothing Then
                content(7 * RowNumber + 5) = oDataTable.Rows(RowNumber).Item("MachiningDiameter")
            Else
                content(7 * RowNumber + 5) = ""
            End If
            If Not oDataTable.Rows(RowNumber).Item("MachiningDepth") Is Nothing Then
                content(7 * RowNumber + 6) = oDataTable.Rows(RowNumber).Item("MachiningDepth")
            Else
                content(7 * RowNumber + 6) = ""
            End If

        Next

        Return content
    End Function

#End Region

#Region " UnderCuts Machine Info "

    ''' <summary>
    ''' Removes all machining steps of one undercut. DeleteUnderCut calls it first so the foreign
    ''' key on UnderCutIndex no longer blocks the UnderCuts delete.
    ''' </summary>
    Function DeleteUnderCutsMachiningInfo(ByVal UnderCutIndex As Long) As Boolean
        Try
            Dim oCmd As OleDbCommand
            Dim strCommand As String = "Delete from UnderCutsMachiningInfo where UnderCutIndex=" & UnderCutIndex

            oCmd = New OleDbCommand(strCommand, oDatabaseconn)
            oCmd.ExecuteNonQuery()
            oCmd = Nothing
            Return True
        Catch ex As Exception
            Throw New Exception("UnderCutsMachiningInfo cannot be deleted as it referenced by an UnderCut.")
        End Try
    End Function

    ''' <summary>
    ''' The index arrives as String but the parameter is declared Int32, so the provider must turn
    ''' the text into a whole number before the query runs. Steps come back ordered by
    ''' MachiningIndex.
    ''' </summary>
    Sub GetUnderCutsMachiningInfo(ByRef oUnderCutsMachiningInfoDataTable As DataTable, ByVal oUnderCutIndex As String)
        Dim strSQL As String
        strSQL = "Select MachiningInfoID, UnderCutIndex, MachiningIndex, MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth from UnderCutsMachiningInfo where UnderCutIndex = ? Order By MachiningIndex"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@UnderCutIndex", oUnderCutIndex)
        oDataAdapter.SelectCommand.Parameters.Item("@UnderCutIndex").DbType = DbType.Int32
        Try
            oDataAdapter.FillSchema(oUnderCutsMachiningInfoDataTable, SchemaType.Source)
            oDataAdapter.Fill(oUnderCutsMachiningInfoDataTable)
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Column and parameter order match the INSERT list, as positional binding requires. Returns
    ''' True only when one row was inserted.
    ''' </summary>
    Private Function InsertUnderCutsMachiningInfo(ByRef oUnderCutsMachiningInfo As UnderCutMachiningInfoProperty) As Boolean
        Dim bAns As Boolean = False
        Dim strSQL As String
        strSQL = "Insert into UnderCutsMachiningInfo (UnderCutIndex, MachiningIndex, MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth) " & _
        " values (?,?,?,?,?,?)"
        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@UnderCutIndex", oUnderCutsMachiningInfo.UnderCutIndex)
            oCmd.Parameters.AddWithValue("@MachiningIndex", oUnderCutsMachiningInfo.MachiningIndex)
            oCmd.Parameters.AddWithValue("@MachiningOperation", oUnderCutsMachiningInfo.MachiningOperation)
            oCmd.Parameters.AddWithValue("@MachiningToolName", oUnderCutsMachiningInfo.MachiningToolName)
            oCmd.Parameters.AddWithValue("@MachiningDiameter", oUnderCutsMachiningInfo.MachiningDiameter)
            oCmd.Parameters.AddWithValue("@MachiningDepth", oUnderCutsMachiningInfo.MachiningDepth)
            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 1 Then bAns = True
            oCmd = Nothing
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while inserting data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return bAns
    End Function
    ''' <summary>
    ''' The four SET values come before the two WHERE keys, matching the marker order.
    ''' </summary>
    Private Function UpdateUnderCutsMachiningInfo(ByRef oUnderCutsMachiningInfo As UnderCutMachiningInfoProperty) As Boolean
        Dim bAns As Boolean = False
        Dim strSQL As String
        strSQL = "Update UnderCutsMachiningInfo set MachiningOperation = ?, MachiningToolName = ?, MachiningDiameter = ?, MachiningDepth = ?  " & _
        "where UnderCutIndex=? and MachiningIndex=?"

        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@MachiningOperation", oUnderCutsMachiningInfo.MachiningOperation)
            oCmd.Parameters.AddWithValue("@MachiningToolName", oUnderCutsMachiningInfo.MachiningToolName)
            oCmd.Parameters.AddWithValue("@MachiningDiameter", oUnderCutsMachiningInfo.MachiningDiameter)
            oCmd.Parameters.AddWithValue("@MachiningDepth", oUnderCutsMachiningInfo.MachiningDepth)
            oCmd.Parameters.AddWithValue("@UnderCutIndex", oUnderCutsMachiningInfo.UnderCutIndex)
            oCmd.Parameters.AddWithValue("@MachiningIndex", oUnderCutsMachiningInfo.MachiningIndex)
            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 1 Then bAns = True
            oCmd = Nothing
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while inserting data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return bAns
    End Function
    ''' <summary>
    ''' Same upsert as SetOringMachiningInfo, keyed on UnderCutIndex and MachiningIndex. InsertOnly
    ''' skips the update path, so every element is inserted even when the pair exists. The created
    ''' table has no unique constraint on the pair, so a second row with the same MachiningIndex
    ''' results. The lookup still runs because Or evaluates both sides.
    ''' </summary>
    Function SetUnderCutsMachiningInfo(ByRef oUnderCutsMachiningInfo() As UnderCutMachiningInfoProperty, Optional ByVal InsertOnly As Boolean = False) As Boolean
        For Index As Integer = 0 To oUnderCutsMachiningInfo.Length - 1
            Dim strCommand As String = "Select MachiningInfoID from UnderCutsMachiningInfo where UnderCutIndex=" & oUnderCutsMachiningInfo(Index).UnderCutIndex & " and MachiningIndex =" & oUnderCutsMachiningInfo(Index).MachiningIndex
            Dim lValue As Integer = GetIntegerValueUsingCommandExecuteScalar(strCommand)
            If lValue = -1 Or InsertOnly Then
                InsertUnderCutsMachiningInfo(oUnderCutsMachiningInfo(Index))
            Else
                UpdateUnderCutsMachiningInfo(oUnderCutsMachiningInfo(Index))
            End If
        Next
        Return True
    End Function

#End Region

#Region " Slots Machining Info "
    ''' <summary>
    ''' Removes all machining steps of one slot; DeleteSlot calls it before deleting the Slots row
    ''' because of the foreign key on SlotIndex.
    ''' </summary>
    Function DeleteSlotsMachiningInfo(ByVal SlotIndex As Long) As Boolean
        Try
            Dim oCmd As OleDbCommand
            Dim strCommand As String = "Delete from SlotsMachiningInfo where SlotIndex=" & SlotIndex

            oCmd = New OleDbCommand(strCommand, oDatabaseconn)
            Dim i As Integer = oCmd.ExecuteNonQuery
            oCmd = Nothing
            Return True
        Catch ex As Exception
            Throw New Exception("SlotsMachiningInfo cannot be deleted as it referenced by a Slot")
        End Try
    End Function

    ''' <summary>
    ''' Same as GetUnderCutsMachiningInfo for slots: the text index is sent as Int32, and steps come
    ''' ordered by MachiningIndex.
    ''' </summary>
    Sub GetSlotsMachiningInfoDataTable(ByRef oSlotsMachiningInfoDataTable As DataTable, ByVal oSlotIndex As String)
        Dim strSQL As String
        strSQL = "Select MachiningInfoID, SlotIndex, MachiningIndex, MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth from SlotsMachiningInfo where SlotIndex = ? Order By MachiningIndex"
        Dim oDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(strSQL, oDatabaseconn)
        oDataAdapter.SelectCommand.Parameters.AddWithValue("@SlotIndex", oSlotIndex)
        oDataAdapter.SelectCommand.Parameters.Item("@SlotIndex").DbType = DbType.Int32
        Try
            oDataAdapter.FillSchema(oSlotsMachiningInfoDataTable, SchemaType.Source)
            oDataAdapter.Fill(oSlotsMachiningInfoDataTable)
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while reading data from Cavity Library." & vbCrLf & ex.Message)
        Finally
            oDataAdapter.Dispose()
            oDataAdapter = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds one slot step, with parameters in INSERT column order. Returns True only when one row
    ''' was inserted.
    ''' </summary>
    Private Function InsertSlotMachiningInfo(ByRef oSlotMachiningInfo As SlotMachiningInfoProperty) As Boolean
        Dim bAns As Boolean = False
        Dim strSQL As String
        strSQL = "Insert into SlotsMachiningInfo (SlotIndex, MachiningIndex, MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth) " & _
        " values (?,?,?,?,?,?)"
        Try
            Dim oCmd As OleDbCommand
            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@SlotIndex", oSlotMachiningInfo.SlotIndex)
            oCmd.Parameters.AddWithValue("@MachiningIndex", oSlotMachiningInfo.MachiningIndex)
            oCmd.Parameters.AddWithValue("@MachiningOperation", oSlotMachiningInfo.MachiningOperation)
            oCmd.Parameters.AddWithValue("@MachiningToolName", oSlotMachiningInfo.MachiningToolName)
            oCmd.Parameters.AddWithValue("@MachiningDiameter", oSlotMachiningInfo.MachiningDiameter)
            oCmd.Parameters.AddWithValue("@MachiningDepth", oSlotMachiningInfo.MachiningDepth)
            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 1 Then bAns = True
            oCmd = Nothing
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while inserting data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return bAns
    End Function

    ''' <summary>
    ''' Unlike the O-ring and undercut updates, this one declares types: the four SET values as
    ''' String and the two keys as Int32.
    ''' </summary>
    Private Function UpdateSlotMachiningInfo(ByRef oSlotsMachiningInfo As SlotMachiningInfoProperty) As Boolean
        Dim bAns As Boolean = False
        Dim strSQL As String
        strSQL = "Update SlotsMachiningInfo set MachiningOperation = ?, MachiningToolName = ?, MachiningDiameter = ?, MachiningDepth = ?  " & _
        "where SlotIndex=? and MachiningIndex=?"

        Try
            Dim oCmd As OleDbCommand

            oCmd = New OleDbCommand(strSQL, oDatabaseconn)
            oCmd.Parameters.AddWithValue("@MachiningOperation", oSlotsMachiningInfo.MachiningOperation)
            oCmd.Parameters.Item("@MachiningOperation").DbType = DbType.String
            oCmd.Parameters.AddWithValue("@MachiningToolName", oSlotsMachiningInfo.MachiningToolName)
            oCmd.Parameters.Item("@MachiningToolName").DbType = DbType.String
            oCmd.Parameters.AddWithValue("@MachiningDiameter", oSlotsMachiningInfo.MachiningDiameter)
            oCmd.Parameters.Item("@MachiningDiameter").DbType = DbType.String
            oCmd.Parameters.AddWithValue("@MachiningDepth", oSlotsMachiningInfo.MachiningDepth)
            oCmd.Parameters.Item("@MachiningDepth").DbType = DbType.String
            oCmd.Parameters.AddWithValue("@SlotIndex", oSlotsMachiningInfo.SlotIndex)
            oCmd.Parameters.Item("@SlotIndex").DbType = DbType.Int32
            oCmd.Parameters.AddWithValue("@MachiningIndex", oSlotsMachiningInfo.MachiningIndex)
            oCmd.Parameters.Item("@MachiningIndex").DbType = DbType.Int32


            Dim lResult As Integer = oCmd.ExecuteNonQuery
            If lResult = 1 Then bAns = True
            oCmd = Nothing
        Catch ex As Exception
            Throw New IO.FileNotFoundException("Error while inserting data in Cavity Library." & vbCrLf & ex.Message)
        End Try
        Return bAns
    End Function

    ''' <summary>
    ''' Same upsert on SlotIndex and MachiningIndex as the other two Set methods. Returns True
    ''' whenever every element is written; a failing insert or update throws out of the loop.
    ''' </summary>
    Function SetSlotsMachiningInfo(ByRef oSlotsMachiningInfo() As SlotMachiningInfoProperty) As Boolean
        Dim bAns As Boolean = True
        For Index As Integer = 0 To oSlotsMachiningInfo.Length - 1
            Dim strSQL As String = "Select MachiningInfoID from SlotsMachiningInfo where SlotIndex=" & oSlotsMachiningInfo(Index).SlotIndex & " and MachiningIndex =" & oSlotsMachiningInfo(Index).MachiningIndex
            Dim lValue As Integer = GetIntegerValueUsingCommandExecuteScalar(strSQL)
            If lValue = -1 Then
                InsertSlotMachiningInfo(oSlotsMachiningInfo(Index))
            Else
                UpdateSlotMachiningInfo(oSlotsMachiningInfo(Index))
            End If
        Next

        Return bAns

    End Function

#End Region


#Region "Refresh Database"


    ''' <summary>
    ''' Adds the seven add-on tables to a library that lacks them. If IsDatabaseUpgraded finds
    ''' OringGrooves, or SQL mode is on, nothing is created and True is returned. Otherwise all
    ''' CREATE TABLE statements run in one transaction. Any error rolls the transaction back and is
    ''' rethrown as Exception with the provider message.
    ''' </summary>
    Function UpgradeDatabaseTo745() As Boolean
        Dim bRes As Boolean = False
        If IsDatabaseUpgraded() Then       'This means database already updated
            bRes = True
        Else
            Try
                ' Because the Finally block always resets oTrans, it is Nothing on entry. If
                ' BeginTransaction itself fails, the rollback below is skipped.
                oTrans = oDatabaseconn.BeginTransaction
                Dim ocmd As OleDbCommand

                'Create O-ring Grooves Table
                Dim strSQL As String = "CREATE TABLE OringGrooves (OringIndex COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                                                                            "IsCounterBore Logical," & _
                                                                            "DashNumber Text(10) Not Null," & _
                                                                            "OringInnerDia Text(20) Not Null," & _
                                                                            "OringOuterDia Text(20) Not Null," & _
                                                                            "OringWidth Text(20) Not Null," & _
                                                                            "GrooveWidth Text(20) ," & _
                                                                            "GrooveLength Text(20) Not Null," & _
                                                                            "GrooveRadius Text(20) Not Null," & _
                                                                            "GrooveOuterDia Text(20) Not Null)"
                ' OleDb will not run a command on a connection with a pending local transaction
                ' unless the command is enlisted, so each new command gets oTrans before it
                ' executes. In this Access DDL, COUNTER is an AutoNumber key, Logical a Yes/No
                ' field and Long a 32-bit integer.
                ocmd = New OleDbCommand(strSQL, oDatabaseconn)
                ocmd.Transaction = oTrans
                ocmd.ExecuteNonQuery()

                'Create Under cut Index, used at all library for indexing
                strSQL = "CREATE TABLE UnderCuts (UnderCutIndex COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                                                                        "UnderCutID Text(50) Not Null," & _
                                                                        "UnderCutDiameter Double Not Null," & _
                                                                        "UnderCutDepth Double Not Null," & _
                                                                        "UnderCutHeight Double Not Null," & _
                                                                        "UnderCutCenterOffset Double Not Null," & _
                                                                        "UnderCutRotationAngle Double Not Null)"
                ' The parent tables OringGrooves, UnderCuts and Slots are created before any table
                ' whose FOREIGN KEY references them, because a REFERENCES clause needs its target
                ' to exist.
                ocmd = New OleDbCommand(strSQL, oDatabaseconn)
                ocmd.Transaction = oTrans
                ocmd.ExecuteNonQuery()

                'Create Slots Table
                strSQL = "CREATE TABLE Slots (SlotIndex COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                                                "SlotID Text(50) Not Null," & _
                                                "SlotDiameter Double Not Null," & _
                                                "SlotDepth Double Not Null," & _
                                                "SlotWidth Double Not Null," & _
                                                "SlotRotationAngle Double)"
                ' SlotRotationAngle is the only slot dimension allowed to be null.
                ocmd = New OleDbCommand(strSQL, oDatabaseconn)
                ocmd.Transaction = oTrans
                ocmd.ExecuteNonQuery()

                'Create Slot Machining info table
                strSQL = "CREATE TABLE SlotsMachiningInfo (MachiningInfoID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                                                            "SlotIndex Long Not Null," & _
                                                            "MachiningIndex Double Not Null," & _
                                                            "MachiningOperation Text(30) ," & _
                                                            "MachiningToolName Text(50)," & _
                                                            "MachiningDiameter Text(20)," & _
                                                            "MachiningDepth Text(20), " & _
                                                            "CONSTRAINT FKSlotIndex FOREIGN KEY (SlotIndex) REFERENCES Slots)"
                ' MachiningIndex is a Double, so step numbers need not be whole. The machining
                ' diameter and depth are text, like the O-ring dimensions.
                ocmd = New OleDbCommand(strSQL, oDatabaseconn)
                ocmd.Transaction = oTrans
                ocmd.ExecuteNonQuery()

                'Create UnderCut Machining info table
                strSQL = "CREATE TABLE UnderCutsMachiningInfo (MachiningInfoID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                                                            "UnderCutIndex Long Not Null," & _
                                                            "MachiningIndex Double Not Null," & _
                                                            "MachiningOperation Text(30) ," & _
                                                            "MachiningToolName Text(50)," & _
                                                            "MachiningDiameter Text(20)," & _
                                                            "MachiningDepth Text(20), " & _
                                                            "CONSTRAINT FKUnderCutIndex FOREIGN KEY (UnderCutIndex) REFERENCES UnderCuts)"
                ' The foreign key to UnderCuts is the reason DeleteUnderCut removes these steps
                ' before the UnderCuts row.
                ocmd = New OleDbCommand(strSQL, oDatabaseconn)
                ocmd.Transaction = oTrans
                ocmd.ExecuteNonQuery()

                'Create Oring Machining info table
                strSQL = "CREATE TABLE ORingMachiningInfo (MachiningInfoID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                                                            "ORingIndex Long Not Null," & _
                                                            "MachiningIndex Double Not Null," & _
                                                            "MachiningOperation Text(30) ," & _
                                                            "MachiningToolName Text(50)," & _
                                                            "MachiningDiameter Text(20)," & _
                                                            "MachiningDepth Text(20), " & _
                                                            "CONSTRAINT FKOringIndex FOREIGN KEY (ORingIndex) REFERENCES OringGrooves)"
                ocmd = New OleDbCommand(strSQL, oDatabaseconn)
                ocmd.Transaction = oTrans
                ' The foreign key to OringGrooves is the reason DeleteOringGroove removes these
                ' steps first.
                ocmd.ExecuteNonQuery()

                'Create CAvityOringGroove table
                strSQL = "CREATE TABLE CavityOringGrooves (CavityOringID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                                                            "LibraryCode Long Not Null," & _
                                                            "CavityIndex Long Not Null," & _
                                                            "FootprintIndex Long Not Null," & _
                                                            "OringIndex Long Not Null," & _
                                                            "CONSTRAINT FKCavityOringLibraryCode FOREIGN KEY (LibraryCode) REFERENCES LibraryNameIndex (LibraryCode), " & _
                                                            "CONSTRAINT FKCavityOringIndex FOREIGN KEY (OringIndex) REFERENCES OringGrooves)"
                ' Both link tables reference LibraryNameIndex (LibraryCode), which must already
                ' exist in the library. If it does not, this statement fails and the whole upgrade
                ' is rolled back.
                ocmd = New OleDbCommand(strSQL, oDatabaseconn)
                ocmd.Transaction = oTrans
                ocmd.ExecuteNonQuery()


                'Creating cavity under cut table
                strSQL = "CREATE TABLE CavityUnderCuts (CavityUnderCutID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                                                                            "LibraryCode Long Not Null," & _
                                                                            "CavityIndex Long Not Null," & _
                                                                            "UnderCutIndex Long Not Null," & _
                                                                            "IsBuiltInUnderCut Logical," & _
                                                                            "CONSTRAINT FKCavityUndercutLibraryCode FOREIGN KEY (LibraryCode) REFERENCES LibraryNameIndex (LibraryCode), " & _
                                                                            "CONSTRAINT FKCavityUnderCutIndex FOREIGN KEY (UnderCutIndex) REFERENCES UnderCuts)"
                ' CavityUnderCuts has no unique constraint on cavity and undercut, which is why
                ' InsertCavityUnderCut can add the same link twice.
                ocmd = New OleDbCommand(strSQL, oDatabaseconn)
                ocmd.Transaction = oTrans
                ocmd.ExecuteNonQuery()

                'Commiting transactions as all usdata processesed and no error have found
                oTrans.Commit()
                bRes = True
            Catch ex As Exception
                If Not oTrans Is Nothing Then
                    oTrans.Rollback()
                End If
                ' The provider's message is kept after the fixed text, but the original exception
                ' object is not attached.
                Throw New Exception("Error in upgrading database. Previous state restored." & vbCrLf & ex.Message)
            Finally
                oTrans = Nothing
            End Try
        End If
        Return bRes
    End Function

#End Region
End Class
