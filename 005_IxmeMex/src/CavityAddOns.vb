' Reads and writes a cavity tool library over one OLE DB connection: O-ring grooves, undercuts,
' slots, their machining rows, and the CavityOringGrooves and CavityUnderCuts links that tie them
' to a library code and cavity. A constructor picks a unit-specific library file or a raw
' connection string from the shared UseSqlConnection flag and opens oDatabaseconn. Every later
' call uses that connection until CloseConn. Inserts read new keys from @@identity straight after
' the insert, and the Set...MachiningInfo methods upsert one entry at a time. Deletes remove
' machining rows before their parent, and refuse undercuts and O-rings still linked to a cavity.
' UpgradeDatabaseTo745 creates the tables in one transaction.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.SqlClient
Imports VelviNex
Imports System.Data.OleDb
Imports System.Data

''' <summary>
''' Each instance owns the connection its constructor opens and keeps it open across calls until
''' CloseConn. The class inherits IOException, so an instance is also an exception object.
''' </summary>
Public Class CavityAddOns
    Inherits IOException
    ''' <summary>
    ''' Opened by a constructor and shared by every command, adapter and reader in the class.
    ''' CloseConn sets it to Nothing, after which any call that builds a command on it fails.
    ''' </summary>
    Private oDatabaseconn As OleDbConnection
    Private ColumnField As ArrayList
    ''' <summary>
    ''' Set only inside UpgradeDatabaseTo745 and cleared in its Finally. No other command in the
    ''' class is given this transaction, so OleDb would reject other commands on this connection
    ''' while it is pending.
    ''' </summary>
    Private oTrans As OleDbTransaction
    ''' <summary>
    ''' Holds the DataBasePath argument exactly as passed, before the constructor appends a
    ''' backslash and file name to its local copy. In SQL mode this value is used whole as the
    ''' connection string.
    ''' </summary>
    Private dbPath As String

#Region "Common Utilities"
    ''' <summary>
    ''' Resolves and opens the library. In file mode the unit picks InchVESTMDToolsLibrary or
    ''' MMVESTMDToolsLibrary under DataBasePath, with the current DBExtension; in SQL mode dbPath is
    ''' the connection string. For example, DataBasePath "Lib" with strUnit "mm" opens
    ''' "Lib\MMVESTMDToolsLibrary" plus DBExtension. Failures inside the Try reach the caller as
    ''' FileNotFoundException.
    ''' </summary>
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String)
        dbPath = DataBasePath
        ' The SqlDataConnection object is not kept; the branch below reads the shared
        ' UseSqlConnection flag.
        Dim sq As New IxmeMex.SqlDataConnection(dbPath, strUnit, False)
        Try
            If Not UseSqlConnection Then
                ' Ensures a separator before the file name, so "Lib" and "Lib\" both become
                ' "Lib\".
                If Not (DataBasePath.EndsWith("\")) Then DataBasePath = DataBasePath + "\"
                ' Existence is tested on the Inch file name for either unit.
                If My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary" & DBExtension) = False Then
                    ' Falls back to the .mdb extension when the file with the current DBExtension
                    ' is missing. DBExtension is shared, so the switch to ".mdb" persists for
                    ' later constructors and for the MM file name built below.
                    If My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary.mdb") = False Then
                        Throw New FileNotFoundException("Cavity Library does not exist on specified path.")
                    Else
                        DBExtension = ".mdb"
                    End If
                End If
                ' Compares case-insensitively, so "INCH" and "inch" both pick the Inch file; any
                ' other value, including an empty string, picks the MM file.
                If strUnit.ToLower = "Inch".ToLower Then
                    DataBasePath = DataBasePath + "InchVESTMDToolsLibrary" + DBExtension
                Else
                    DataBasePath = DataBasePath + "MMVESTMDToolsLibrary" + DBExtension
                End If
                ' OLE DB Services = -4 enables the provider's services except resource pooling and
                ' automatic transaction enlistment.
                oDatabaseconn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;OLE DB Services = -4;Data Source=" + DataBasePath + ";")
            Else
                ' In SQL mode the unmodified dbPath goes to OleDbConnection, so the DataBasePath
                ' argument must then be a full OLE DB connection string rather than a folder.
                oDatabaseconn = New OleDbConnection(dbPath)
            End If
            ' Opened once here; no method in the class reopens the connection.
            oDatabaseconn.Open()
        Catch ex As Exception
            ' Wraps failures from the Try, including the not-found throw above and Open errors,
            ' into a FileNotFoundException that carries only the original message. The
            ' SqlDataConnection step sits before the Try and is not wrapped.
            Throw New FileNotFoundException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the library the same way as the two-argument constructor. UseLibraryMode False
    ''' forces IxmeMex.UseSqlConnection to False, so the file branch is taken whatever the flag held
    ''' before. True builds SqlDataConnection exactly as that constructor does.
    ''' </summary>
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String, ByVal UseLibraryMode As Boolean)
        dbPath = DataBasePath
        If UseLibraryMode = True Then
            Dim SqlData As New IxmeMex.SqlDataConnection(dbPath, strUnit, False)
        Else
            ' The flag is set through IxmeMex, so the change also applies to the UseSqlConnection
            ' reads in the Insert and Update methods of every instance of this class.
            IxmeMex.UseSqlConnection = False
        End If

        Try
            If Not UseSqlConnection Then
                If Not (DataBasePath.EndsWith("\")) Then DataBasePath = DataBasePath + "\"
                If My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary" & DBExtension) = False Then
                    If My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary.mdb") = False Then
                        Throw New FileNotFoundException("Cavity Library does not exist on specified path.")
                    Else
                        DBExtension = ".mdb"
                    End If
                End If
                If strUnit.ToLower = "Inch".ToLower Then
                    DataBasePath = DataBasePath + "InchVESTMDToolsLibrary" + DBExtension
                Else
                    DataBasePath = DataBasePath + "MMVESTMDToolsLibrary" + DBExtension
                End If
                oDatabaseconn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;OLE DB Services = -4;Data Source=" + DataBasePath + ";")
            Else
                oDatabaseconn = New OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New FileNotFoundException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds UseDatabasePathFromParamter, which is passed to the four-argument SqlDataConnection
    ''' overload in library mode. The remaining steps match the other constructors.
    ''' </summary>
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String, ByVal UseLibraryMode As Boolean, ByVal UseDatabasePathFromParamter As Boolean)
        dbPath = DataBasePath
        If UseLibraryMode = True Then
            Dim SqlData As New IxmeMex.SqlDataConnection(dbPath, strUnit, UseDatabasePathFromParamter, False)
        Else
            IxmeMex.UseSqlConnection = False
        End If
        Try
            If Not UseSqlConnection Then
                If Not (DataBasePath.EndsWith("\")) Then DataBasePath = DataBasePath + "\"
                If My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary" & DBExtension) = False Then
                    If My.Computer.FileSystem.FileExists(DataBasePath & "InchVESTMDToolsLibrary.mdb") = False Then
                        Throw New FileNotFoundException("Cavity Library does not exist on specified path.")
                    Else
                        DBExtension = ".mdb"
                    End If
                End If
                If strUnit.ToLower = "Inch".ToLower Then
                    DataBasePath = DataBasePath + "InchVESTMDToolsLibrary" + DBExtension
                Else
                    DataBasePath = DataBasePath + "MMVESTMDToolsLibrary" + DBExtension
                End If
                oDatabaseconn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;OLE DB Services = -4;Data Source=" + DataBasePath + ";")
            Else
                oDatabaseconn = New OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New FileNotFoundException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes and disposes only an open connection, but clears the field in either case, so a
    ''' second call does nothing. Exceptions are swallowed. Afterwards IsConnectionOpen returns
    ''' False and query methods fail on the Nothing connection.
    ''' </summary>
    Public Sub CloseConn()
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
    ''' Reports False for a cleared field or for any state other than Open, such as Closed or
    ''' Broken.
    ''' </summary>
    Public Function IsConnectionOpen() As Boolean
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
    ''' Probes for the OringGrooves table by counting its rows; a failing query, such as one against
    ''' a missing table, yields False. With UseSqlConnection set, the probe is skipped and True is
    ''' returned, so UpgradeDatabaseTo745 then does nothing.
    ''' </summary>
    Public Function IsDatabaseUpgraded() As Boolean
        If UseSqlConnection = False Then
            Dim sqlCmdText As String = "Select count(*) from OringGrooves"
            Try
                Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
                sqlCmd.ExecuteScalar()
            Catch ex As Exception
                Return False
            Finally
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Normalises a numeric value to a String through Double in the current culture and returns
    ''' other values unchanged. Empty text and text containing "/" pass through. Non-numeric text
    ''' without "/" reaches Double.Parse, whose exception is caught, and the input is returned.
    ''' Under Option Strict Off the return converts the Double to String, so "1.50" comes back as
    ''' "1.5" in a culture whose separator is a period. A Nothing value fails at the first ToString,
    ''' which is outside the Try.
    ''' </summary>
    Private Function GetCultureDependentDoubleStringValue(ByVal value As Object) As String
        If value.ToString = "" Then
            Return value
        Else
            Try
                If IsNumeric(value.ToString) = False Then
                    If InStr(value.ToString, "/") = 0 Then
                        Return Double.Parse(value.ToString)
                    Else
                        Return value
                    End If
                Else
                    Return Double.Parse(value.ToString)
                End If
            Catch ex As Exception
                Return value
            End Try
        End If


    End Function

    ''' <summary>
    ''' Stores DBNull in RowObject for Nothing, DBNull or blank input, and the input object itself
    ''' otherwise. So "  " becomes DBNull, while " 5 " is stored untrimmed. RowObject must not be
    ''' Nothing on entry, because GetType runs before any check.
    ''' </summary>
    Private Sub CheckNsetValueExistOrNot(ByRef RowObject As Object, ByVal Str As Object, Optional ByVal DoEvaluateStringInDouble As Boolean = False)
        Dim myData_Type As System.Type = RowObject.GetType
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
    ''' Converts a decimal, a fraction or a mixed number to Double. "" gives 0.0 and numeric text is
    ''' parsed directly. Otherwise the text is split on "-": "1-3/4" gives whole "1" and fraction
    ''' "3/4", so the result is 1 + 3/4 = 1.75. Text without "-", such as "3/8", gives 3/8 = 0.375.
    ''' Parse errors are not caught and reach the caller.
    ''' </summary>
    Private Function EvaluateToDouble(ByVal CDia As String) As Double
        Dim st_wholeNumber As String
        Dim st_numerator As String
        Dim st_denominator As String
        Dim arrNums() As String
        Select Case CDia
            Case ""
                Return 0.0
            Case Else
                If IsNumeric(CDia) Then
                    Return Double.Parse(CDia)
                End If
                If IsNumeric(CDia) = False And InStr(CDia, "/") = 0 Then
                    EvaluateToDouble = Double.Parse(CDia)
                End If
                If IsNumeric(CDia) = False Then
                    arrNums = Split(CDia, "-")
                    ' One "-" gives UBound 1, which is read as a whole number followed by a
                    ' fraction.
                    If UBound(arrNums) = 1 Then
                        st_wholeNumber = arrNums(0)
                        arrNums = Split(arrNums(1), "/")
                        st_numerator = arrNums(0)
                        st_denominator = arrNums(1)
                        Return Double.Parse(st_wholeNumber) + Double.Parse(st_numerator) / Double.Parse(st_denominator)
                    Else
                        arrNums = Split(CDia, "/")
                        st_numerator = arrNums(0)
                        st_denominator = arrNums(1)
                        Return Double.Parse(st_numerator) / Double.Parse(st_denominator)
                    End If
                End If
        End Select
    End Function

#End Region

#Region "Cavity OGrooves"
    ''' <summary>
    ''' Runs one scalar query and returns the first column of the first row. A query with no rows
    ''' and a failed query both return Nothing, while a Null cell returns DBNull. The typed wrappers
    ''' below turn these cases into their own sentinel values.
    ''' </summary>
    Private Function GetValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Object
        Try
            Return New OleDbCommand(sqlCommandText, oDatabaseconn).ExecuteScalar
        Catch ex As Exception
            Return Nothing
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Maps Nothing to String.Empty; DBNull becomes its ToString result, which is also empty.
    ''' </summary>
    Private Function GetStringValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As String
        Dim obj As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        If obj Is Nothing Then Return String.Empty
        Return obj.ToString()
    End Function

    ''' <summary>
    ''' Used by the existence checks, which select an index column. A non-zero index converts to
    ''' True. No row (Nothing), index 0, and a DBNull that makes ToBoolean throw all give False. For
    ''' example, IsSlotExist(7) reads 7 and returns True.
    ''' </summary>
    Private Function GetBooleanValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Boolean
        Dim obj As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            Return Convert.ToBoolean(obj)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns -1 for no row, a failed query, or a value ToInt32 cannot convert. So a count(*)
    ''' query yields 0 or more on success and -1 on failure, and the upsert lookups read -1 as "no
    ''' row yet".
    ''' </summary>
    Private Function GetIntegerValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Integer
        Dim obj As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            If obj Is Nothing Then Return -1
            Return Convert.ToInt32(obj)
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Converts through UInt32 and widens to Long. Returns -1 for no row, for a failed query, or
    ''' for a value outside 0 to 4294967295, such as a negative index.
    ''' </summary>
    Private Function GetLongValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Long
        Dim obj As Object = GetValueUsingCommandExecuteScalar(sqlCommandText)
        Try
            If obj Is Nothing Then Return -1
            Return Convert.ToUInt32(obj)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Throws FileNotFoundException when the command fails. The caller owns the open reader
    ''' and must close it.
    ''' </summary>
    Private Function GetDataReader(ByVal sqlCommandText As String) As OleDbDataReader
        ' The reader uses the default command behaviour, so closing it leaves oDatabaseconn open
        ' for the next call.
        Try
            Dim sqlCmd As New OleDbCommand(sqlCommandText, oDatabaseconn)
            Return sqlCmd.ExecuteReader()
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Repoints the existing link for LibraryCode, CavityIndex and FootprintIndex to a new
    ''' OringIndex and returns that link's CavityOringID. It returns -1 when the update does not
    ''' change exactly one row. The parameter object is read, not modified.
    ''' </summary>
    Public Function UpdateCavityOringGroove(ByRef CavityOringGroovesInfo As CavityOringGrooveProperty) As Integer
        Dim result As Integer = -1

        Dim sqlCmdText As String = "Update CavityOringGrooves set OringIndex=? where " & _
                                   "LibraryCode=? and " & _
                                   "CavityIndex=? and " & _
                                   "FootprintIndex=?"
        Try
            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            ' OleDb binds ? placeholders by position, not by name; the @ names only serve the
            ' Parameters lookup that sets DbType. The parameters must therefore be added in the
            ' order OringIndex, LibraryCode, CavityIndex, FootprintIndex to match the
            ' placeholders.
            sqlCmd.Parameters.AddWithValue("@OringIndex", CavityOringGroovesInfo.OringIndex)
            sqlCmd.Parameters("@OringIndex").DbType = DbType.Int32
            sqlCmd.Parameters.AddWithValue("@LibraryCode", CavityOringGroovesInfo.LibraryCode)
            sqlCmd.Parameters("@LibraryCode").DbType = DbType.Int32
            sqlCmd.Parameters.AddWithValue("@CavityIndex", CavityOringGroovesInfo.CavityIndex)
            sqlCmd.Parameters("@CavityIndex").DbType = DbType.Int32
            sqlCmd.Parameters.AddWithValue("@FootprintIndex", CavityOringGroovesInfo.FootprintIndex)
            sqlCmd.Parameters("@FootprintIndex").DbType = DbType.Int32
            If sqlCmd.ExecuteNonQuery() = 1 Then
                ' The follow-up select reuses the command and its four parameters, which is why
                ' its WHERE clause lists OringIndex first: the positions line up with the
                ' update's. For a link (2, 15, 3) moved to O-ring 8, the select finds the row with
                ' OringIndex 8 and returns its ID.
                sqlCmd.CommandText = "select CavityOringID from CavityOringGrooves where OringIndex=? and LibraryCode=? and CavityIndex=? and FootprintIndex=?"
                result = CInt(sqlCmd.ExecuteScalar())
            End If
        Catch ex As Exception
            Throw New FileNotFoundException("Error while updating data in Cavity Library." + vbCrLf + ex.Message)
        End Try

        Return result


    End Function

    Public Function InsertCavityOringGroove(ByRef CavityOringGroovesInfo As CavityOringGrooveProperty) As Integer
        ' If this cavity and footprint already link this O-ring, nothing is inserted and the
        ' existing link's CavityOringID is returned. Only the first distinct OringIndex returned is
        ' compared, and -1 means there is no link yet.
        If GetOringIndexForCavity(CavityOringGroovesInfo.LibraryCode, CavityOringGroovesInfo.CavityIndex, CavityOringGroovesInfo.FootprintIndex) = CavityOringGroovesInfo.OringIndex Then
            ' Parameters are added in this select's placeholder order. AddWithValue returns the
            ' new parameter, so DbType is set in the same statement.
            Dim linkCmd As New OleDbCommand("select CavityOringID from CavityOringGrooves where LibraryCode=? and CavityIndex=? and FootprintIndex=? and OringIndex=?", oDatabaseconn)
            linkCmd.Parameters.AddWithValue("@LibraryCode", CavityOringGroovesInfo.LibraryCode).DbType = DbType.Int32
            linkCmd.Parameters.AddWithValue("@CavityIndex", CavityOringGroovesInfo.CavityIndex).DbType = DbType.Int32
            linkCmd.Parameters.AddWithValue("@FootprintIndex", CavityOringGroovesInfo.FootprintIndex).DbType = DbType.Int32
            linkCmd.Parameters.AddWithValue("@OringIndex", CavityOringGroovesInfo.OringIndex).DbType = DbType.Int32
            Return CInt(linkCmd.ExecuteScalar())
        End If
        ' Reached when the cavity and footprint have no link, or when their first distinct O-ring
        ' differs. A cavity already linked to another O-ring therefore gets a second link row here
        ' rather than a replacement.
        Dim result As Integer = -1
        Dim sqlCmdText As String = "Insert into CavityOringGrooves (LibraryCode, CavityIndex, FootprintIndex, OringIndex) values (?, ?, ?, ?)"
        Try

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)

            sqlCmd.Parameters.AddWithValue("@LibraryCode", CavityOringGroovesInfo.LibraryCode)
            sqlCmd.Parameters("@LibraryCode").DbType = DbType.Int32
            sqlCmd.Parameters.AddWithValue("@CavityIndex", CavityOringGroovesInfo.CavityIndex)
            sqlCmd.Parameters("@CavityIndex").DbType = DbType.Int32
            sqlCmd.Parameters.AddWithValue("@FootprintIndex", CavityOringGroovesInfo.FootprintIndex)
            sqlCmd.Parameters("@FootprintIndex").DbType = DbType.Int32
            sqlCmd.Parameters.AddWithValue("@OringIndex", CavityOringGroovesInfo.OringIndex)
            sqlCmd.Parameters("@OringIndex").DbType = DbType.Int32
            If sqlCmd.ExecuteNonQuery() = 1 Then
                ' @@identity reports the last autonumber generated on this connection, so it must
                ' run on oDatabaseconn directly after the insert.
                sqlCmd.CommandText = "select @@identity as CavityOringID"
                result = CInt(sqlCmd.ExecuteScalar())
            End If
        Catch ex As Exception
            ' Insert and identity failures both surface as a FileNotFoundException with the driver
            ' message appended. The duplicate check above lies outside this Try.
            Throw New FileNotFoundException("Error while updating data in Cavity Library." + vbCrLf + ex.Message)
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Despite the name, the query has no DISTINCT and returns every link row. FillSchema gives the
    ''' caller's table the source columns and the CavityOringID key. Filling a table that already
    ''' holds rows therefore refreshes rows with matching keys instead of adding duplicates. The
    ''' table is filled in place, so it must already exist.
    ''' </summary>
    Public Sub GetAllDistinctCavityOringGrooves(ByRef oOringGroovesDataTable As DataTable)


        Dim sqlCmdText As String = "Select CavityOringID, LibraryCode, CavityIndex, FootprintIndex, OringIndex from CavityOringGrooves"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)

        Try
            sqlAdapter.FillSchema(oOringGroovesDataTable, SchemaType.Source)

            sqlAdapter.Fill(oOringGroovesDataTable)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Values are concatenated into the SQL text. LibraryCode 3, CavityIndex 12 and the default
    ''' footprint give "... LibraryCode=3 and CavityIndex = 12 and FootprintIndex = -1". The default
    ''' -1 is matched literally: it selects rows stored with footprint -1, not every footprint.
    ''' </summary>
    Public Function GetCavityOringGroovesIndicesInDataTable(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, Optional ByVal FootprintIndex As Integer = -1) As DataTable
        Dim UCDataTab As New DataTable
        Dim sqlCmdText As String = "Select distinct OringIndex from CavityOringGrooves where " & _
                                    "LibraryCode=" & LibraryCode & " and " & _
                                    "CavityIndex = " & CavityIndex & " and " & _
                                    "FootprintIndex = " & FootprintIndex
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)

        Try
            sqlAdapter.FillSchema(UCDataTab, SchemaType.Source)

            sqlAdapter.Fill(UCDataTab)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try


        Return UCDataTab
    End Function
    ''' <summary>
    ''' Copies the distinct O-ring indices into the caller's array as strings, resizing the array to
    ''' the row count. With no rows the array is left exactly as passed in, so a caller reusing an
    ''' array may still see earlier results.
    ''' </summary>
    Public Sub GetCavityOringGroovesIndices(ByRef oCavityOringGroovesIndices() As String, ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, Optional ByVal FootprintIndex As Integer = -1)
        Dim OringDataTab As DataTable = GetCavityOringGroovesIndicesInDataTable(LibraryCode, CavityIndex, FootprintIndex)
        Dim NoOfRows As Integer = OringDataTab.Rows.Count

        If NoOfRows > 0 Then
            ReDim Preserve oCavityOringGroovesIndices(NoOfRows - 1)
            For intCavRow As Integer = 0 To OringDataTab.Rows.Count - 1
                oCavityOringGroovesIndices(intCavRow) = CStr(OringDataTab.Rows(intCavRow)("OringIndex"))
            Next
        End If
        OringDataTab = Nothing
    End Sub

    ''' <summary>
    ''' True when the first distinct OringIndex for this cavity and footprint is non-zero. No row
    ''' and failed queries map to False through GetBooleanValueUsingCommandExecuteScalar.
    ''' </summary>
    Public Function IsOringGrooveExistForCavity(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, Optional ByVal FootprintIndex As Integer = -1) As Boolean
        Dim sqlCmdText As String = "Select distinct OringIndex from CavityOringGrooves where " & _
                                    "LibraryCode=" & LibraryCode & " and " & _
                                    "CavityIndex = " & CavityIndex & " and " & _
                                    "FootprintIndex = " & FootprintIndex
        Return GetBooleanValueUsingCommandExecuteScalar(sqlCmdText)

    End Function
    ''' <summary>
    ''' Drops the footprint filter, so a link on any footprint of the cavity counts.
    ''' </summary>
    Public Function IsOringGrooveExistForParentCavity(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer) As Boolean
        Dim sqlCmdText As String = "Select distinct OringIndex from CavityOringGrooves where " & _
                                    "LibraryCode=" & LibraryCode & " and " & _
                                    "CavityIndex = " & CavityIndex
        Return GetBooleanValueUsingCommandExecuteScalar(sqlCmdText)

    End Function
    ''' <summary>
    ''' Checks the whole library, whatever the cavity and footprint.
    ''' </summary>
    Public Function IsAnyOringGrooveExistForLibrary(ByVal LibraryCode As Integer) As Boolean
        Dim sqlCmdText As String = "Select distinct OringIndex from CavityOringGrooves where " & _
                                    "LibraryCode=" & LibraryCode
        Return GetBooleanValueUsingCommandExecuteScalar(sqlCmdText)
    End Function

    ''' <summary>
    ''' Returns one OringIndex for the cavity and footprint, or -1 when there is none. When several
    ''' O-rings are linked, DISTINCT without ORDER BY leaves the choice of row to the provider, so
    ''' InsertCavityOringGroove compares against just one of them.
    ''' </summary>
    Public Function GetOringIndexForCavity(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, Optional ByVal FootprintIndex As Integer = -1) As Long
        Dim sqlCmdText As String = "Select distinct OringIndex from CavityOringGrooves where " & _
                                    "LibraryCode=" & LibraryCode & " and " & _
                                    "CavityIndex = " & CavityIndex & " and " & _
                                    "FootprintIndex = " & FootprintIndex
        Return GetLongValueUsingCommandExecuteScalar(sqlCmdText)
    End Function

    ''' <summary>
    ''' The pre-check only asks whether the cavity and footprint have any link; the delete then
    ''' narrows to this OringIndex. True means at least one row was removed. A missing link and any
    ''' exception both give False.
    ''' </summary>
    Public Function DeleteCavityOringGroove(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal OringIndex As Integer, Optional ByVal FootprintIndex As Integer = -1) As Boolean
        Dim result As Boolean = False
        Try
            If IsOringGrooveExistForCavity(LibraryCode, CavityIndex, FootprintIndex) Then
                Dim sqlCmdText As String = "Delete From CavityOringGrooves where LibraryCode = " & LibraryCode & _
                                           " and CavityIndex = " & CavityIndex & _
                                           " and OringIndex = " & OringIndex & _
                                           " and FootprintIndex = " & FootprintIndex
                Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
                Dim rowscount As Integer = sqlCmd.ExecuteNonQuery()
                If rowscount >= 1 Then result = True
            End If
        Catch ex As Exception

        End Try
        Return result
    End Function
    ''' <summary>
    ''' Object form of the index overload. FootPrintIndex in this SQL differs from the column name
    ''' only in case, which the database ignores in column names.
    ''' </summary>
    Public Function DeleteCavityOringGroove(ByVal oCavityOGProperty As CavityOringGrooveProperty) As Boolean
        Dim result As Boolean = False
        Try
            If IsOringGrooveExistForCavity(oCavityOGProperty.LibraryCode, oCavityOGProperty.CavityIndex, oCavityOGProperty.FootprintIndex) Then
                Dim sqlCmdText As String = "Delete From CavityOringGrooves where LibraryCode = " & oCavityOGProperty.LibraryCode & _
                                           " and CavityIndex = " & oCavityOGProperty.CavityIndex & _
                                           " and OringIndex = " & oCavityOGProperty.OringIndex & _
                                           " and FootPrintIndex = " & oCavityOGProperty.FootprintIndex
                Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
                Dim rowscount As Integer = sqlCmd.ExecuteNonQuery()
                If rowscount >= 1 Then result = True
            End If
        Catch ex As Exception

        End Try
        Return result
    End Function
    ''' <summary>
    ''' Removes the cavity's O-ring links on every footprint; the OringGrooves rows themselves stay.
    ''' Errors are swallowed, and the caller gets no row count.
    ''' </summary>
    Public Sub DeleteSingleCavityAllOringGrooves(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer)
        Try
            Dim sqlCmdText As String = "Delete From CavityOringGrooves where LibraryCode = " & LibraryCode & _
                                       " and CavityIndex = " & CavityIndex
            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Narrower form of the cavity delete: only the links on this footprint are removed.
    ''' </summary>
    Public Sub DeleteFootprintAllOringGrooves(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal FootprintIndex As Integer)
        Try
            Dim sqlCmdText As String = "Delete From CavityOringGrooves where LibraryCode = " & LibraryCode & _
                                       " and CavityIndex = " & CavityIndex & _
                                        " and FootprintIndex = " & FootprintIndex
            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Clears every O-ring link in the library. Like the other bulk deletes, it reports nothing and
    ''' ignores failures.
    ''' </summary>
    Public Sub DeleteLibraryAllCavityOringGrooves(ByVal LibraryCode As Integer)
        Try
            Dim sqlCmdText As String = "Delete From CavityOringGrooves where LibraryCode = " & LibraryCode
            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Removes only CavityUnderCuts link rows. The UnderCuts rows and their machining info remain;
    ''' DeleteUnderCut can remove them afterwards, and it refuses while links still exist.
    ''' </summary>
    Public Sub DeleteSingleCavityAllUnderCuts(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer)
        Try
            Dim sqlCmdText As String = "Delete From CavityUnderCuts where LibraryCode = " & LibraryCode & _
                                       " and CavityIndex = " & CavityIndex
            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Library-wide form of the undercut link delete. DeleteUnderCutFromCavityUndercuts runs the
    ''' same statement but returns a result and throws on failure.
    ''' </summary>
    Public Sub DeleteLibraryAllCavityUnderCuts(ByVal LibraryCode As Integer)
        Try
            Dim sqlCmdText As String = "Delete From CavityUnderCuts where LibraryCode = " & LibraryCode
            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Cavity Undercut"


    ''' <summary>
    ''' Removes one cavity's link to an undercut, then the undercut itself. The pre-check asks
    ''' whether the cavity has any undercut of the given built-in kind, but the delete matches on
    ''' UnderCutIndex alone within the cavity. DeleteUnderCut runs only when exactly one link row
    ''' was removed. If another cavity still links the undercut, DeleteUnderCut throws and this
    ''' method returns False. The link removed here stays removed, because no transaction spans the
    ''' two steps.
    ''' </summary>
    Public Function DeleteCavityUnderCut(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal UnderCutIndex As Integer, ByVal BuiltInUnderCut As Boolean) As Boolean
        Dim result As Boolean = False
        Try
            If IsUnderCutExistForCavity(LibraryCode, CavityIndex, BuiltInUnderCut) Then
                Dim sqlCmdText As String = "Delete From CavityUnderCuts where LibraryCode = " & LibraryCode & _
                                           " and CavityIndex = " & CavityIndex & _
                                           " and UnderCutIndex = " & UnderCutIndex
                Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
                If sqlCmd.ExecuteNonQuery() = 1 Then
                    If (DeleteUnderCut(UnderCutIndex)) Then result = True
                End If
            End If
        Catch ex As Exception

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Object form of the same two-step delete; UnderCutIndex is narrowed with CInt before
    ''' DeleteUnderCut is called.
    ''' </summary>
    Public Function DeleteCavityUnderCut(ByVal oUnderCutProperty As CavityUnderCutProperty) As Boolean

        Dim result As Boolean = False
        Try
            If IsUnderCutExistForCavity(oUnderCutProperty.LibraryCode, oUnderCutProperty.CavityIndex, oUnderCutProperty.IsBuiltInUnderCut) Then
                Dim sqlCmdText As String = "Delete From CavityUnderCuts where LibraryCode = " & oUnderCutProperty.LibraryCode & _
                                           " and CavityIndex = " & oUnderCutProperty.CavityIndex & _
                                           " and UnderCutIndex = " & oUnderCutProperty.UnderCutIndex
                Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
                If sqlCmd.ExecuteNonQuery() = 1 Then
                    If (DeleteUnderCut(CInt(oUnderCutProperty.UnderCutIndex))) Then result = True
                End If
            End If
        Catch ex As Exception

        End Try
        Return result

    End Function
    Public Function InsertCavityUnderCut(ByRef oUnderCut As CavityUnderCutProperty) As Integer

        Dim result As Integer = -1
        Dim sqlCmdText As String = "Insert into CavityUnderCuts (LibraryCode, CavityIndex, UnderCutIndex, IsBuiltInUnderCut) values (?,?,?,?)"
        Try
            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.Parameters.AddWithValue("@LibraryCode", oUnderCut.LibraryCode)
            sqlCmd.Parameters("@LibraryCode").DbType = DbType.Int32
            sqlCmd.Parameters.AddWithValue("@CavityIndex", oUnderCut.CavityIndex)
            sqlCmd.Parameters("@CavityIndex").DbType = DbType.Int32
            sqlCmd.Parameters.AddWithValue("@UnderCutIndex", oUnderCut.UnderCutIndex)
            sqlCmd.Parameters("@UnderCutIndex").DbType = DbType.Int32
            ' The flag goes through GetBooleanIntegerValue and is then typed as Boolean, matching
            ' the Logical column.
            sqlCmd.Parameters.AddWithValue("@IsBuiltInUnderCut", GetBooleanIntegerValue(oUnderCut.IsBuiltInUnderCut))
            sqlCmd.Parameters("@IsBuiltInUnderCut").DbType = DbType.Boolean
            If sqlCmd.ExecuteNonQuery() = 1 Then
                sqlCmd.CommandText = "select @@identity as CavityUnderCutID"
                result = CInt(sqlCmd.ExecuteScalar())
            End If
        Catch ex As Exception
            Throw New FileNotFoundException("Error while updating data in Cavity Library." + vbCrLf + ex.Message)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns every link row. As with the O-ring links, FillSchema's key on CavityUnderCutID makes
    ''' a refill of a populated table merge rows by key.
    ''' </summary>
    Public Sub GetAllDistinctCavityUnderCuts(ByRef oUnderCutsDataTable As DataTable)
        Dim sqlCmdText As String = "Select CavityUnderCutID, LibraryCode, CavityIndex, UnderCutIndex, IsBuiltInUnderCut from CavityUnderCuts"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)
        Try
            sqlAdapter.FillSchema(oUnderCutsDataTable, SchemaType.Source)

            sqlAdapter.Fill(oUnderCutsDataTable)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Selects the distinct undercut indices of one cavity, filtered by the built-in flag, which
    ''' GetBooleanIntegerValue renders into the SQL text.
    ''' </summary>
    Public Function GetCavityUnderCutIndicesInDataTable(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal BuiltInUnderCut As Boolean) As DataTable
        Dim UCDataTab As New DataTable
        Dim sqlCmdText As String = "Select distinct UnderCutIndex from CavityUnderCuts where " & _
                                    "LibraryCode=" & LibraryCode & " and " & _
                                    "CavityIndex = " & CavityIndex & " and " & _
                                    "IsBuiltInUnderCut = " & GetBooleanIntegerValue(BuiltInUnderCut)

        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)
        Try
            sqlAdapter.FillSchema(UCDataTab, SchemaType.Source)

            sqlAdapter.Fill(UCDataTab)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try
        Return UCDataTab
    End Function

    ''' <summary>
    ''' True when the first matching UnderCutIndex of that built-in kind is non-zero.
    ''' </summary>
    Public Function IsUnderCutExistForCavity(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal BuiltInUnderCut As Boolean) As Boolean
        Dim sqlCmdText As String = "Select distinct UnderCutIndex from CavityUnderCuts where " & _
                                    "LibraryCode=" & LibraryCode & " and " & _
                                    "CavityIndex = " & CavityIndex & " and " & _
                                    "IsBuiltInUnderCut = " & GetBooleanIntegerValue(BuiltInUnderCut)
        Return GetBooleanValueUsingCommandExecuteScalar(sqlCmdText)

    End Function
    ''' <summary>
    ''' Ignores the built-in flag, so built-in and added undercuts both count.
    ''' </summary>
    Public Function IsAnyTypeOfUnderCutExistForCavity(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer) As Boolean
        Dim sqlCmdText As String = "Select distinct UnderCutIndex from CavityUnderCuts where " & _
                                    "LibraryCode=" & LibraryCode & " and " & _
                                    "CavityIndex = " & CavityIndex

        Return GetBooleanValueUsingCommandExecuteScalar(sqlCmdText)
    End Function
    ''' <summary>
    ''' Library-wide form of the check above.
    ''' </summary>
    Public Function IsAnyTypeOfUnderCutExistForLibrary(ByVal LibraryCode As Integer) As Boolean
        Dim sqlCmdText As String = "Select distinct UnderCutIndex from CavityUnderCuts where " & _
                                    "LibraryCode=" & LibraryCode
        Return GetBooleanValueUsingCommandExecuteScalar(sqlCmdText)
    End Function
    ''' <summary>
    ''' Same copy-and-resize rule as GetCavityOringGroovesIndices: no rows leaves the caller's array
    ''' untouched.
    ''' </summary>
    Public Sub GetCavityUnderCutIndices(ByRef oUnderCuts() As String, ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal BuiltInUnderCut As Boolean)
        Dim UnderCutDataTab As DataTable = GetCavityUnderCutIndicesInDataTable(LibraryCode, CavityIndex, BuiltInUnderCut)
        Dim NoOfRows As Integer = UnderCutDataTab.Rows.Count

        If NoOfRows > 0 Then
            ReDim Preserve oUnderCuts(NoOfRows - 1)
            For intCavRow As Integer = 0 To UnderCutDataTab.Rows.Count - 1
                oUnderCuts(intCavRow) = CStr(UnderCutDataTab.Rows(intCavRow)("UnderCutIndex"))
            Next
        End If
        UnderCutDataTab = Nothing
    End Sub
    ''' <summary>
    ''' Reads with a data reader and grows the array by one slot per row. Rows 4 and 9 give ("4",
    ''' "9"), and a larger array passed in shrinks to two elements. With no rows the loop never runs
    ''' and the array keeps its previous contents. The reader is closed here, as GetDataReader
    ''' requires.
    ''' </summary>
    Public Sub GetAllUnderCutIndicesForACavity(ByRef oUnderCuts() As String, ByVal LibraryCode As Integer, ByVal CavityIndex As Integer)
        Dim sqlCmdText As String = "Select distinct UnderCutIndex from CavityUnderCuts where " & _
                                    "LibraryCode=" & LibraryCode & " and " & _
                                    "CavityIndex = " & CavityIndex

        Dim oDataReader As OleDbDataReader = GetDataReader(sqlCmdText)
        Dim CavItem As Integer = 0
        While oDataReader.Read
            ReDim Preserve oUnderCuts(CavItem)
            oUnderCuts(CavItem) = CStr(oDataReader("UnderCutIndex"))
            CavItem += 1
        End While
        oDataReader.Close()
    End Sub

    ''' <summary>
    ''' Library-wide form of the reader loop above, with the same empty-result rule.
    ''' </summary>
    Public Sub GetAllUnderCutIndicesForALibrary(ByRef oUnderCuts() As String, ByVal LibraryCode As Integer)
        Dim sqlCmdText As String = "Select distinct UnderCutIndex from CavityUnderCuts where " & _
                                    "LibraryCode=" & LibraryCode

        Dim oDataReader As OleDbDataReader = GetDataReader(sqlCmdText)
        Dim CavItem As Integer = 0
        While oDataReader.Read
            ReDim Preserve oUnderCuts(CavItem)
            oUnderCuts(CavItem) = CStr(oDataReader("UnderCutIndex"))
            CavItem += 1
        End While
        oDataReader.Close()
    End Sub

    ''' <summary>
    ''' Joins each link to its UnderCuts row to return the dimensions along with the built-in flag.
    ''' Links whose UnderCutIndex has no UnderCuts row drop out of the inner join. UnderCutIndex is
    ''' qualified because both tables have that column. DISTINCT folds identical rows, such as the
    ''' same undercut linked twice to one cavity.
    ''' </summary>
    Public Function GetCavityUnderCuts(ByVal LibraryCode As Integer, ByVal CavityIndex As Integer, ByVal BuiltInUnderCut As Boolean) As DataTable
        Dim UCs As New DataTable
        Dim sqlCmdText As String = "Select distinct CavityUnderCuts.UnderCutIndex, UnderCutID, UnderCutDiameter, UnderCutDepth, UnderCutHeight, UnderCutCenterOffset, UnderCutRotationAngle," & _
                               " IsBuiltInUnderCut" & _
                               " from  CavityUnderCuts Inner Join UnderCuts on CavityUnderCuts.UnderCutIndex = UnderCuts.UnderCutIndex " & _
                               " where CavityUnderCuts.LibraryCode=" & LibraryCode & " and CavityUnderCuts.CavityIndex = " & CavityIndex & _
                               " and IsBuiltInUnderCut=" & GetBooleanIntegerValue(BuiltInUnderCut)
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)
        Try
            sqlAdapter.FillSchema(UCs, SchemaType.Source)

            sqlAdapter.Fill(UCs)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try

        Return UCs

    End Function
#End Region

#Region "Slots"

    ''' <summary>
    ''' Deletes the slot's SlotsMachiningInfo rows first, because FKSlotIndex makes them block the
    ''' slot row. No transaction joins the two steps, so a failed slot delete leaves the machining
    ''' rows already removed. Every failure, including one from the machining delete, is reported
    ''' with the same referenced-by-cavity message. True means exactly one slot row was removed.
    ''' </summary>
    Public Function DeleteSlot(ByVal SlotIndex As Integer) As Boolean
        Dim result As Boolean = False
        Try
            DeleteSlotsMachiningInfo(SlotIndex)
            Dim sqlCmdText As String = "Delete From Slots where SlotIndex = " & SlotIndex

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            If sqlCmd.ExecuteNonQuery() = 1 Then
                result = True
            End If
        Catch ex As Exception
            Throw New Exception("Slot cannot be deleted as it referenced by some cavity")
        End Try
        Return result
    End Function

    Public Function InsertSlot(ByRef oSlotsInfo As SlotProperty) As Integer

        Dim result As Integer = -1
        Dim sqlCmdText As String = "Insert into Slots (SlotID, SlotDiameter, SlotDepth, SlotWidth, SlotRotationAngle) values (?, ?, ?, ?, ?)"
        Try

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)

            sqlCmd.Parameters.AddWithValue("@SlotID", oSlotsInfo.SlotID)
            If Not UseSqlConnection Then
                sqlCmd.Parameters.AddWithValue("@SlotDiameter", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotDiameter))
                sqlCmd.Parameters.AddWithValue("@SlotDepth", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotDepth))
                sqlCmd.Parameters.AddWithValue("@SlotWidth", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotWidth))
                sqlCmd.Parameters.AddWithValue("@SlotRotationAngle", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotRotationAngle))
            Else
                sqlCmd.Parameters.AddWithValue("@SlotDiameter", oSlotsInfo.SlotDiameter)
                sqlCmd.Parameters.AddWithValue("@SlotDepth", oSlotsInfo.SlotDepth)
                sqlCmd.Parameters.AddWithValue("@SlotWidth", oSlotsInfo.SlotWidth)
                sqlCmd.Parameters.AddWithValue("@SlotRotationAngle", oSlotsInfo.SlotRotationAngle)
            End If

            If sqlCmd.ExecuteNonQuery() = 1 Then
                sqlCmd.CommandText = "select @@identity as SlotIndex"
                result = CInt(sqlCmd.ExecuteScalar())
            End If
        Catch ex As Exception
            Throw New FileNotFoundException("Error while updating data in Cavity Library." + vbCrLf + ex.Message)
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Fills the caller's table with every slot, sorted by SlotID. SlotID is a Text(50) column, so
    ''' IDs sort as text: "10" comes before "9". FillSchema's SlotIndex key makes a refill of the
    ''' same table merge rows by key.
    ''' </summary>
    Public Sub GetAllDistinctSlots(ByRef oSlotsDataTable As DataTable)
        Dim sqlCmdText As String = "Select SlotIndex, SlotID, SlotDiameter, SlotDepth, SlotWidth, SlotRotationAngle" & _
                                      " from Slots" & _
                                      " Order By SlotID"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)

        Try
            sqlAdapter.FillSchema(oSlotsDataTable, SchemaType.Source)

            sqlAdapter.Fill(oSlotsDataTable)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Single-slot form; it returns at most one row, since SlotIndex is the key.
    ''' </summary>
    Public Function GetSlotInfoInDataTable(ByVal oSlotIndex As Integer) As DataTable
        Dim SDataTable As New DataTable
        Dim sqlCmdText As String = "Select SlotIndex, SlotID, SlotDiameter, SlotDepth, SlotWidth, SlotRotationAngle" & _
                                      " from Slots" & _
                                      " where SlotIndex =" & oSlotIndex & _
                                      " Order By SlotID"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)
        Try
            sqlAdapter.FillSchema(SDataTable, SchemaType.Source)

            sqlAdapter.Fill(SDataTable)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try

        Return SDataTable
    End Function

    ''' <summary>
    ''' Returns a new SlotProperty filled from the row, or left as constructed when the index does
    ''' not exist. SlotRotationAngle is the one slot column the upgrade schema allows to be Null.
    ''' CDbl on DBNull throws InvalidCastException, and these conversions sit outside the Try.
    ''' </summary>
    Public Function GetSlotInfo(ByVal oSlotIndex As Integer) As SlotProperty
        Dim SDataTable As New DataTable
        Dim sqlCmdText As String = "Select SlotIndex, SlotID, SlotDiameter, SlotDepth, SlotWidth, SlotRotationAngle" & _
                                      " from Slots" & _
                                      " where SlotIndex =" & oSlotIndex
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)
        Dim oSlotInfo As SlotProperty
        Try
            sqlAdapter.FillSchema(SDataTable, SchemaType.Source)

            sqlAdapter.Fill(SDataTable)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try

        oSlotInfo = New SlotProperty
        If (SDataTable.Rows.Count > 0) Then
            oSlotInfo.SlotIndex = CLng(SDataTable.Rows(0)("SlotIndex"))
            oSlotInfo.SlotID = CStr(SDataTable.Rows(0)("SlotID"))
            oSlotInfo.SlotDiameter = CDbl(SDataTable.Rows(0)("SlotDiameter"))
            oSlotInfo.SlotDepth = CDbl(SDataTable.Rows(0)("SlotDepth"))
            oSlotInfo.SlotWidth = CDbl(SDataTable.Rows(0)("SlotWidth"))
            oSlotInfo.SlotRotationAngle = CDbl(SDataTable.Rows(0)("SlotRotationAngle"))
        End If
        SDataTable = Nothing
        Return oSlotInfo
    End Function

    ''' <summary>
    ''' Overwrites every column of the slot at SlotIndex and returns False when no row matched. The
    ''' index is part of the SQL text, while the five values are positional parameters in SET order.
    ''' In file mode the dimension strings from GetCultureDependentDoubleStringValue are then typed
    ''' Double, leaving the provider to convert them.
    ''' </summary>
    Public Function UpdateSlot(ByRef oSlotsInfo As SlotProperty, ByVal SlotIndex As Integer) As Boolean

        Dim result As Boolean = True
        Dim sqlCmdText As String = "Update Slots set SlotID=?, SlotDiameter=?, SlotDepth=?, SlotWidth=?, SlotRotationAngle=? where SlotIndex=" & SlotIndex
        Try

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)

            ' The ID is stored exactly as given, the same form as at insert time.
            sqlCmd.Parameters.AddWithValue("@SlotID", oSlotsInfo.SlotID)
            sqlCmd.Parameters("@SlotID").DbType = DbType.String
            If Not UseSqlConnection Then
                sqlCmd.Parameters.AddWithValue("@SlotDiameter", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotDiameter))
                sqlCmd.Parameters("@SlotDiameter").DbType = DbType.Double
                sqlCmd.Parameters.AddWithValue("@SlotDepth", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotDepth))
                sqlCmd.Parameters("@SlotDepth").DbType = DbType.Double
                sqlCmd.Parameters.AddWithValue("@SlotWidth", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotWidth))
                sqlCmd.Parameters("@SlotWidth").DbType = DbType.Double
                sqlCmd.Parameters.AddWithValue("@SlotRotationAngle", GetCultureDependentDoubleStringValue(oSlotsInfo.SlotRotationAngle))
                sqlCmd.Parameters("@SlotRotationAngle").DbType = DbType.Double
            Else
                sqlCmd.Parameters.AddWithValue("@SlotDiameter", oSlotsInfo.SlotDiameter)
                sqlCmd.Parameters("@SlotDiameter").DbType = DbType.Double
                sqlCmd.Parameters.AddWithValue("@SlotDepth", oSlotsInfo.SlotDepth)
                sqlCmd.Parameters("@SlotDepth").DbType = DbType.Double
                sqlCmd.Parameters.AddWithValue("@SlotWidth", oSlotsInfo.SlotWidth)
                sqlCmd.Parameters("@SlotWidth").DbType = DbType.Double
                sqlCmd.Parameters.AddWithValue("@SlotRotationAngle", oSlotsInfo.SlotRotationAngle)
                sqlCmd.Parameters("@SlotRotationAngle").DbType = DbType.Double
            End If

            If sqlCmd.ExecuteNonQuery() = 0 Then result = False
        Catch ex As Exception
            Throw New FileNotFoundException("Error while updating data in Cavity Library." + vbCrLf + ex.Message)
        End Try

        Return result
    End Function
    ''' <summary>
    ''' True when the slot exists and its index is non-zero.
    ''' </summary>
    Public Function IsSlotExist(ByVal SlotIndex As Integer) As Boolean
        Dim sqlCmdText As String = "Select distinct SlotIndex from Slots where " & _
                                    "SlotIndex=" & SlotIndex
        Return GetBooleanValueUsingCommandExecuteScalar(sqlCmdText)
    End Function

#End Region

#Region "UnderCuts"

    Public Function DeleteUnderCut(ByVal UnderCutIndex As Integer) As Boolean
        Dim result As Boolean = False
        Try
            ' count(*) gives 0 or more. If the count query itself fails, the wrapper returns -1,
            ' which passes this check.
            If GetIntegerValueUsingCommandExecuteScalar("Select count(*) from CavityUnderCuts where UnderCutIndex = " & UnderCutIndex) > 0 Then
                Throw New Exception("UnderCut cannot be deleted as it referenced by a Cavity.")
            End If
            'Delete machining info first
            DeleteUnderCutsMachiningInfo(UnderCutIndex)
            ' No transaction spans these two deletes, so an undercut still linked from
            ' CavityUnderCuts is refused above, before its machining rows are removed.
            Dim sqlCmdText As String = "Delete From UnderCuts where UnderCutIndex = " & UnderCutIndex

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            ' True only when exactly one UnderCuts row was removed; an index that does not exist
            ' gives False.
            If sqlCmd.ExecuteNonQuery() = 1 Then
                result = True
            End If
        Catch ex As Exception
            ' Every failure, the refusal above included, leaves with this one message, so callers
            ' see the same text for a live link as for any other database error.
            Throw New Exception("UnderCut cannot be deleted as it referenced by a Cavity.")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Removes every undercut link in a library and reports whether at least one was removed. An
    ''' empty library gives False, and errors give a generic exception. The UnderCuts rows stay.
    ''' </summary>
    Public Function DeleteUnderCutFromCavityUndercuts(ByVal LibraryCodeIndex As Integer) As Boolean
        Dim result As Boolean = False
        Try

            Dim sqlCmdText As String = "Delete From CavityUnderCuts where LibraryCode = " & LibraryCodeIndex
            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            If sqlCmd.ExecuteNonQuery() >= 1 Then
                result = True
            End If
        Catch ex As Exception
            Throw New Exception("UnderCut cannot be deleted.")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' True when the index exists and is non-zero.
    ''' </summary>
    Public Function IsUnderCutExist(ByVal UnderCutIndex As Integer) As Boolean
        Dim UnderCuts As New DataTable
        Dim sqlCmdText As String = "Select distinct UnderCutIndex from UnderCuts where " & _
                                    "UnderCutIndex=" & UnderCutIndex
        Return GetBooleanValueUsingCommandExecuteScalar(sqlCmdText)
    End Function

    Public Function InsertUnderCut(ByRef oUnderCutsInfo As UnderCutProperty) As Integer

        Dim result As Integer = -1
        Dim sqlCmdText As String = "Insert into UnderCuts (UnderCutID, UnderCutDiameter, UnderCutDepth, UnderCutHeight, UnderCutCenterOffset, UnderCutRotationAngle)  values (?, ?, ?, ?, ?, ?)"
        Try

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)

            sqlCmd.Parameters.AddWithValue("@UnderCutID", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutID))
            sqlCmd.Parameters("@UnderCutID").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@UnderCutDiameter", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutDiameter))
            sqlCmd.Parameters("@UnderCutDiameter").DbType = DbType.Double
            sqlCmd.Parameters.AddWithValue("@UnderCutDepth", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutDepth))
            sqlCmd.Parameters("@UnderCutDepth").DbType = DbType.Double
            sqlCmd.Parameters.AddWithValue("@UnderCutHeight", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutHeight))
            sqlCmd.Parameters("@UnderCutHeight").DbType = DbType.Double
            sqlCmd.Parameters.AddWithValue("@UnderCutCenterOffset", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutCenterOffset))
            sqlCmd.Parameters("@UnderCutCenterOffset").DbType = DbType.Double
            sqlCmd.Parameters.AddWithValue("@UnderCutRotationAngle", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutRotationAngle))
            sqlCmd.Parameters("@UnderCutRotationAngle").DbType = DbType.Double

            If sqlCmd.ExecuteNonQuery() = 1 Then
                sqlCmd.CommandText = "select @@identity as UnderCutIndex"
                result = CInt(sqlCmd.ExecuteScalar())
            End If
        Catch ex As Exception
            Throw New FileNotFoundException("Error while updating data in Cavity Library." + vbCrLf + ex.Message)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Every undercut, sorted by UnderCutID as text; refills merge rows on the UnderCutIndex key.
    ''' </summary>
    Public Sub GetAllDistinctUnderCuts(ByRef oUnderCutsDataTable As DataTable)
        Dim sqlCmdText As String = "Select UnderCutIndex, UnderCutID, UnderCutDiameter, UnderCutDepth, UnderCutHeight, UnderCutCenterOffset, UnderCutRotationAngle" & _
                                      " from UnderCuts" & _
                                      " Order By UnderCutID"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)

        Try
            sqlAdapter.FillSchema(oUnderCutsDataTable, SchemaType.Source)

            sqlAdapter.Fill(oUnderCutsDataTable)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns at most one row, with values as stored.
    ''' </summary>
    Public Function GetUnderCutInfoInDataTable(ByVal oUnderCutIndex As Integer) As DataTable
        Dim UCInfo As New DataTable
        Dim sqlCmdText As String = "Select UnderCutIndex, UnderCutID, UnderCutDiameter, UnderCutDepth, UnderCutHeight, UnderCutCenterOffset, UnderCutRotationAngle" & _
                                      " from UnderCuts" & _
                                      " where UnderCutIndex =" & oUnderCutIndex & _
                                      " Order By UnderCutID"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)
        Try
            sqlAdapter.FillSchema(UCInfo, SchemaType.Source)

            sqlAdapter.Fill(UCInfo)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try

        Return UCInfo
    End Function
    ''' <summary>
    ''' Builds an UnderCutProperty from the row, or returns it as constructed when the index is
    ''' missing. The upgrade schema declares every UnderCuts column Not Null, so each CStr and CDbl
    ''' here reads a stored value.
    ''' </summary>
    Public Function GetUnderCutInfo(ByVal oUnderCutIndex As Integer) As UnderCutProperty
        Dim UCInfoDt As New DataTable
        Dim sqlCmdText As String = "Select UnderCutIndex, UnderCutID, UnderCutDiameter, UnderCutDepth, UnderCutHeight, UnderCutCenterOffset, UnderCutRotationAngle" & _
                                      " from UnderCuts" & _
                                      " where UnderCutIndex =" & oUnderCutIndex & _
                                      " Order By UnderCutID"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)
        Dim oUnderCutInfo As UnderCutProperty
        Try
            sqlAdapter.FillSchema(UCInfoDt, SchemaType.Source)

            sqlAdapter.Fill(UCInfoDt)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try

        oUnderCutInfo = New UnderCutProperty
        If (UCInfoDt.Rows.Count > 0) Then
            oUnderCutInfo.UnderCutIndex = CLng(UCInfoDt.Rows(0)("UnderCutIndex"))
            oUnderCutInfo.UnderCutID = CStr(UCInfoDt.Rows(0)("UnderCutID"))
            oUnderCutInfo.UnderCutDiameter = CDbl(UCInfoDt.Rows(0)("UnderCutDiameter"))
            oUnderCutInfo.UnderCutDepth = CDbl(UCInfoDt.Rows(0)("UnderCutDepth"))
            oUnderCutInfo.UnderCutHeight = CDbl(UCInfoDt.Rows(0)("UnderCutHeight"))
            oUnderCutInfo.UnderCutCenterOffset = CDbl(UCInfoDt.Rows(0)("UnderCutCenterOffset"))
            oUnderCutInfo.UnderCutRotationAngle = CDbl(UCInfoDt.Rows(0)("UnderCutRotationAngle"))
        End If
        UCInfoDt = Nothing
        Return oUnderCutInfo
    End Function
    ''' <summary>
    ''' Sets IsBuiltInUnderCut on every link row with this UnderCutIndex, across all libraries and
    ''' cavities. Returns False when no link exists.
    ''' </summary>
    Public Function UpdateCvaityUnderCut(ByVal UnderCutIndex As Integer, ByVal IsBuiltInUC As Boolean) As Boolean
        Dim result As Boolean = True
        Dim sqlCmdText As String = "Update CavityUnderCuts set IsBuiltInUnderCut = ? where UnderCutIndex=" & UnderCutIndex
        Try

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.Parameters.AddWithValue("@IsBuiltInUnderCut", GetBooleanIntegerValue(IsBuiltInUC))
            sqlCmd.Parameters("@IsBuiltInUnderCut").DbType = DbType.Boolean
            If sqlCmd.ExecuteNonQuery() = 0 Then result = False
        Catch ex As Exception
            Throw New FileNotFoundException("Error while updating data in Cavity Library." + vbCrLf + ex.Message)
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Rewrites the undercut at UnderCutIndex with the same value normalisation as InsertUnderCut,
    ''' the ID included. False means no row matched.
    ''' </summary>
    Public Function UpdateUnderCut(ByRef oUnderCutsInfo As UnderCutProperty, ByVal UnderCutIndex As Integer) As Boolean

        Dim result As Boolean = True
        Dim sqlCmdText As String = "Update UnderCuts set UnderCutID = ?, UnderCutDiameter = ?, UnderCutDepth=?, UnderCutHeight =?, UnderCutCenterOffset = ?, UnderCutRotationAngle =? where UnderCutIndex=" & UnderCutIndex
        Try

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)

            sqlCmd.Parameters.AddWithValue("@UnderCutID", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutID))
            sqlCmd.Parameters("@UnderCutID").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@UnderCutDiameter", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutDiameter))
            sqlCmd.Parameters("@UnderCutDiameter").DbType = DbType.Double
            sqlCmd.Parameters.AddWithValue("@UnderCutDepth", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutDepth))
            sqlCmd.Parameters("@UnderCutDepth").DbType = DbType.Double
            sqlCmd.Parameters.AddWithValue("@UnderCutHeight", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutHeight))
            sqlCmd.Parameters("@UnderCutHeight").DbType = DbType.Double
            sqlCmd.Parameters.AddWithValue("@UnderCutCenterOffset", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutCenterOffset))
            sqlCmd.Parameters("@UnderCutCenterOffset").DbType = DbType.Double
            sqlCmd.Parameters.AddWithValue("@UnderCutRotationAngle", GetCultureDependentDoubleStringValue(oUnderCutsInfo.UnderCutRotationAngle))
            sqlCmd.Parameters("@UnderCutRotationAngle").DbType = DbType.Double
            If sqlCmd.ExecuteNonQuery() = 0 Then result = False

        Catch ex As Exception
            Throw New FileNotFoundException("Error while updating data in Cavity Library." + vbCrLf + ex.Message)
        End Try

        Return result
    End Function
#End Region

#Region "O-Ring Grooves"

    Public Function DeleteOringGroove(ByVal OringIndex As Integer) As Boolean
        Dim result As Boolean = False
        Try
            ' A failing count query returns -1 and does not block the delete.
            If GetIntegerValueUsingCommandExecuteScalar("Select count(*) from CavityOringGrooves where OringIndex = " & OringIndex) > 0 Then
                Throw New Exception("O-ring cannot be deleted as it referenced by a cavity.")
            End If
            'Delete all machining infos
            DeleteOringMachiningInfo(OringIndex)

            ' OringMachiningInfo rows point here through FKOringIndex, which is why they go first.
            ' A groove still linked from CavityOringGrooves is refused above, before its machining
            ' rows go, and surfaces as the referenced-by-cavity message.
            Dim sqlCmdText As String = "Delete From OringGrooves where OringIndex = " & OringIndex

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            ' True only when exactly one OringGrooves row was removed. An index that does not
            ' exist gives False, after the machining delete has found nothing to remove.
            If sqlCmd.ExecuteNonQuery() = 1 Then
                result = True
            End If

        Catch ex As Exception
            Throw New Exception("O-ring cannot be deleted as it referenced by a cavity.")
        End Try
        Return result

    End Function

    ''' <summary>
    ''' True when the index exists and is non-zero.
    ''' </summary>
    Public Function IsOringGrooveIndexExist(ByVal OringIndex As Integer) As Boolean
        Dim ORings As New DataTable
        Dim sqlCmdText As String = "Select distinct OringIndex from OringGrooves where " & _
                                    "OringIndex=" & OringIndex
        Return GetBooleanValueUsingCommandExecuteScalar(sqlCmdText)
    End Function
    ''' <summary>
    ''' Finds an O-ring by its dash number and counterbore flag, returning -1 when there is none.
    ''' Single quotes are doubled before the text goes inside the SQL literal, so a dash number A'B
    ''' is sent as 'A''B'.
    ''' </summary>
    Public Function GetOringIndexIfOringGrooveDashNumberExist(ByVal DashNumber As String, ByVal IsCounterBore As Boolean) As Long
        Dim ORings As New DataTable
        Dim sqlCmdText As String = "Select distinct OringIndex from OringGrooves where " & _
                                    "DashNumber='" & Replace(DashNumber, "'", "''") & "'" & _
                                    " and IsCounterBore=" & GetBooleanIntegerValue(IsCounterBore)
        Return GetLongValueUsingCommandExecuteScalar(sqlCmdText)
    End Function


    Public Function InsertOringGrooves(ByRef oOringGroovesInfo As OringGrooveProperty) As Integer
        Dim result As Integer = -1
        result = GetOringIndexIfOringGrooveDashNumberExist(oOringGroovesInfo.DashNumber, oOringGroovesInfo.IsCounterBore)
        ' -1 means no match or a failed lookup; both lead to an insert.
        If (result = -1) Then
            Dim sqlCmdText As String = "Insert into OringGrooves (IsCounterBore, DashNumber, OringInnerDia, OringOuterDia, OringWidth, GrooveWidth, GrooveLength, GrooveRadius, GrooveOuterDia)" & _
                                   "values (?, ?, ?, ?, ?, ?, ?, ?, ?)"
            Try

                Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)

                sqlCmd.Parameters.AddWithValue("@IsCounterBore", GetBooleanIntegerValue(oOringGroovesInfo.IsCounterBore))
                sqlCmd.Parameters("@IsCounterBore").DbType = DbType.Boolean
                sqlCmd.Parameters.AddWithValue("@DashNumber", oOringGroovesInfo.DashNumber)
                sqlCmd.Parameters("@DashNumber").DbType = DbType.String
                sqlCmd.Parameters.AddWithValue("@OringInnerDia", oOringGroovesInfo.OringInnerDia)
                sqlCmd.Parameters("@OringInnerDia").DbType = DbType.String
                sqlCmd.Parameters.AddWithValue("@OringOuterDia", oOringGroovesInfo.OringOuterDia)
                sqlCmd.Parameters("@OringOuterDia").DbType = DbType.String
                sqlCmd.Parameters.AddWithValue("@OringWidth", oOringGroovesInfo.OringWidth)
                sqlCmd.Parameters("@OringWidth").DbType = DbType.String
                sqlCmd.Parameters.AddWithValue("@GrooveWidth", oOringGroovesInfo.GrooveWidth)
                sqlCmd.Parameters("@GrooveWidth").DbType = DbType.String
                sqlCmd.Parameters.AddWithValue("@GrooveLength", oOringGroovesInfo.GrooveLength)
                sqlCmd.Parameters("@GrooveLength").DbType = DbType.String
                sqlCmd.Parameters.AddWithValue("@GrooveRadius", oOringGroovesInfo.GrooveRadius)
                sqlCmd.Parameters("@GrooveRadius").DbType = DbType.String
                sqlCmd.Parameters.AddWithValue("@GrooveOuterDia", oOringGroovesInfo.GrooveOuterDia)
                sqlCmd.Parameters("@GrooveOuterDia").DbType = DbType.String
                If sqlCmd.ExecuteNonQuery() = 1 Then
                    sqlCmd.CommandText = "select @@identity as OringIndex"
                    result = CInt(sqlCmd.ExecuteScalar())
                End If
            Catch ex As Exception
                Throw New FileNotFoundException("Error while updating data in Cavity Library." + vbCrLf + ex.Message)
            End Try
        End If
        Return result
    End Function 'When inserting O-ring information, check to see if this O-ring info is already exist or not. If it is NOT already exist, then add this O-ring record

    ''' <summary>
    ''' Fills every O-ring sorted by DashNumber, then rewrites each non-Null dimension with
    ''' ConvertToCurrentDecimalSeperator; Null cells stay DBNull. Fill accepts changes after
    ''' loading, so these rewrites leave the rows in the Modified state, and a later GetChanges or
    ''' adapter update would treat them as edits. A failing conversion is reported as a read error.
    ''' </summary>
    Public Sub GetAllDistinctOringGrooves(ByRef oOringsDataTable As DataTable)
        Dim sqlCmdText As String = "Select OringIndex, IsCounterBore, DashNumber, OringInnerDia, OringOuterDia, OringWidth, GrooveWidth, GrooveLength, GrooveRadius, GrooveOuterDia" & _
                                      " from OringGrooves" & _
                                      " Order by DashNumber"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)

        Try
            sqlAdapter.FillSchema(oOringsDataTable, SchemaType.Source)

            sqlAdapter.Fill(oOringsDataTable)
            For i As Integer = 0 To oOringsDataTable.Rows.Count - 1
                If Not IsDBNull(oOringsDataTable.Rows(i).Item("OringOuterDia")) Then oOringsDataTable.Rows(i).Item("OringOuterDia") = ConvertToCurrentDecimalSeperator(oOringsDataTable.Rows(i).Item("OringOuterDia").ToString)
                If Not IsDBNull(oOringsDataTable.Rows(i).Item("OringInnerDia")) Then oOringsDataTable.Rows(i).Item("OringInnerDia") = ConvertToCurrentDecimalSeperator(oOringsDataTable.Rows(i).Item("OringInnerDia").ToString)
                If Not IsDBNull(oOringsDataTable.Rows(i).Item("OringWidth")) Then oOringsDataTable.Rows(i).Item("OringWidth") = ConvertToCurrentDecimalSeperator(oOringsDataTable.Rows(i).Item("OringWidth").ToString)
                If Not IsDBNull(oOringsDataTable.Rows(i).Item("GrooveWidth")) Then oOringsDataTable.Rows(i).Item("GrooveWidth") = ConvertToCurrentDecimalSeperator(oOringsDataTable.Rows(i).Item("GrooveWidth").ToString)
                If Not IsDBNull(oOringsDataTable.Rows(i).Item("GrooveLength")) Then oOringsDataTable.Rows(i).Item("GrooveLength") = ConvertToCurrentDecimalSeperator(oOringsDataTable.Rows(i).Item("GrooveLength").ToString)
                If Not IsDBNull(oOringsDataTable.Rows(i).Item("GrooveRadius")) Then oOringsDataTable.Rows(i).Item("GrooveRadius") = ConvertToCurrentDecimalSeperator(oOringsDataTable.Rows(i).Item("GrooveRadius").ToString)
                If Not IsDBNull(oOringsDataTable.Rows(i).Item("GrooveOuterDia")) Then oOringsDataTable.Rows(i).Item("GrooveOuterDia") = ConvertToCurrentDecimalSeperator(oOringsDataTable.Rows(i).Item("GrooveOuterDia").ToString)
            Next
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Returns the row without the decimal-separator conversion that GetAllDistinctOringGrooves and
    ''' GetOringGrooveInfo apply.
    ''' </summary>
    Public Function GetOringGrooveInfoInDataTable(ByVal oOringIndex As Integer) As DataTable
        Dim Oringinfo As New DataTable
        Dim sqlCmdText As String = "Select OringIndex, IsCounterBore, DashNumber, OringInnerDia, OringOuterDia, OringWidth, GrooveWidth, GrooveLength, GrooveRadius, GrooveOuterDia" & _
                                      " from OringGrooves" & _
                                      " where OringIndex =" & oOringIndex & _
                                      " Order by DashNumber"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)
        Try
            sqlAdapter.FillSchema(Oringinfo, SchemaType.Source)

            sqlAdapter.Fill(Oringinfo)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try

        Return Oringinfo
    End Function

    ''' <summary>
    ''' Builds an OringGrooveProperty from the row, or returns it as constructed when the index is
    ''' missing. A Null DashNumber becomes an empty string. Each Null dimension becomes a
    ''' one-character apostrophe string rather than an empty one. Dimensions that are present go
    ''' through ConvertToCurrentDecimalSeperator.
    ''' </summary>
    Public Function GetOringGrooveInfo(ByVal oOringIndex As Integer) As OringGrooveProperty
        Dim OringInfodt As New DataTable
        Dim sqlCmdText As String = "Select OringIndex, IsCounterBore, DashNumber, OringInnerDia, OringOuterDia, OringWidth, GrooveWidth, GrooveLength, GrooveRadius, GrooveOuterDia" & _
                                      " from OringGrooves" & _
                                      " where OringIndex =" & oOringIndex & _
                                      " Order by DashNumber"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)
        Dim oOringGrooveInfo As OringGrooveProperty
        Try
            sqlAdapter.FillSchema(OringInfodt, SchemaType.Source)

            sqlAdapter.Fill(OringInfodt)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try

        oOringGrooveInfo = New OringGrooveProperty
        If (OringInfodt.Rows.Count > 0) Then
            oOringGrooveInfo.OringIndex = CLng(OringInfodt.Rows(0)("OringIndex"))

            If IsDBNull(OringInfodt.Rows(0)("DashNumber")) Then
                oOringGrooveInfo.DashNumber = ""
            Else
                oOringGrooveInfo.DashNumber = CStr(OringInfodt.Rows(0)("DashNumber"))
            End If
            oOringGrooveInfo.IsCounterBore = CBool(OringInfodt.Rows(0)("IsCounterBore"))
            If IsDBNull(OringInfodt.Rows(0)("OringInnerDia")) Then
                oOringGrooveInfo.OringInnerDia = "'"
            Else
                oOringGrooveInfo.OringInnerDia = ConvertToCurrentDecimalSeperator(CStr(OringInfodt.Rows(0)("OringInnerDia")))
            End If
            If IsDBNull(OringInfodt.Rows(0)("OringOuterDia")) Then
                oOringGrooveInfo.OringOuterDia = "'"
            Else
                oOringGrooveInfo.OringOuterDia = ConvertToCurrentDecimalSeperator(CStr(OringInfodt.Rows(0)("OringOuterDia")))
            End If
            If IsDBNull(OringInfodt.Rows(0)("OringWidth")) Then
                oOringGrooveInfo.OringWidth = "'"
            Else
                oOringGrooveInfo.OringWidth = ConvertToCurrentDecimalSeperator(CStr(OringInfodt.Rows(0)("OringWidth")))
            End If
            If IsDBNull(OringInfodt.Rows(0)("GrooveWidth")) Then
                oOringGrooveInfo.GrooveWidth = "'"
            Else
                oOringGrooveInfo.GrooveWidth = ConvertToCurrentDecimalSeperator(CStr(OringInfodt.Rows(0)("GrooveWidth")))
            End If
            If IsDBNull(OringInfodt.Rows(0)("GrooveLength")) Then
                oOringGrooveInfo.GrooveLength = "'"
            Else
                oOringGrooveInfo.GrooveLength = ConvertToCurrentDecimalSeperator(CStr(OringInfodt.Rows(0)("GrooveLength")))
            End If
            If IsDBNull(OringInfodt.Rows(0)("GrooveRadius")) Then
                oOringGrooveInfo.GrooveRadius = "'"
            Else
                oOringGrooveInfo.GrooveRadius = ConvertToCurrentDecimalSeperator(CStr(OringInfodt.Rows(0)("GrooveRadius")))
            End If
            If IsDBNull(OringInfodt.Rows(0)("GrooveOuterDia")) Then
                oOringGrooveInfo.GrooveOuterDia = "'"
            Else
                oOringGrooveInfo.GrooveOuterDia = ConvertToCurrentDecimalSeperator(CStr(OringInfodt.Rows(0)("GrooveOuterDia")))
            End If
        End If
        OringInfodt = Nothing
        Return oOringGrooveInfo
    End Function

    ''' <summary>
    ''' Overwrites the O-ring at OringIndex and returns False when no row matched. Unlike
    ''' InsertOringGrooves, it does not look for another row with the same DashNumber and
    ''' IsCounterBore. An update can therefore create a second match, after which
    ''' GetOringIndexIfOringGrooveDashNumberExist returns just one of them.
    ''' </summary>
    Public Function UpdateOringGrooves(ByRef oOringGroovesInfo As OringGrooveProperty, ByVal OringIndex As Integer) As Boolean

        Dim result As Boolean = True
        Dim sqlCmdText As String = "Update OringGrooves set IsCounterBore=?, DashNumber=?, OringInnerDia=?, OringOuterDia=?, OringWidth=?, " & _
                                   " GrooveWidth=?, GrooveLength=?, GrooveRadius=?, GrooveOuterDia=? where OringIndex=" & OringIndex
        Try

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.Parameters.AddWithValue("@IsCounterBore", GetBooleanIntegerValue(oOringGroovesInfo.IsCounterBore))
            sqlCmd.Parameters("@IsCounterBore").DbType = DbType.Boolean

            sqlCmd.Parameters.AddWithValue("@DashNumber", oOringGroovesInfo.DashNumber)
            sqlCmd.Parameters("@DashNumber").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@OringInnerDia", oOringGroovesInfo.OringInnerDia)
            sqlCmd.Parameters("@OringInnerDia").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@OringOuterDia", oOringGroovesInfo.OringOuterDia)
            sqlCmd.Parameters("@OringOuterDia").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@OringWidth", oOringGroovesInfo.OringWidth)
            sqlCmd.Parameters("@OringWidth").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@GrooveWidth", oOringGroovesInfo.GrooveWidth)
            sqlCmd.Parameters("@GrooveWidth").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@GrooveLength", oOringGroovesInfo.GrooveLength)
            sqlCmd.Parameters("@GrooveLength").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@GrooveRadius", oOringGroovesInfo.GrooveRadius)
            sqlCmd.Parameters("@GrooveRadius").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@GrooveOuterDia", oOringGroovesInfo.GrooveOuterDia)
            sqlCmd.Parameters("@GrooveOuterDia").DbType = DbType.String
            If sqlCmd.ExecuteNonQuery() = 0 Then result = False
        Catch ex As Exception
            Throw New FileNotFoundException("Error while updating data in Cavity Library." + vbCrLf + ex.Message)
        End Try

        Return result
    End Function

#End Region

#Region "O-Ring Machining information"

    ''' <summary>
    ''' Deletes every machining row of the O-ring and returns True even when there were none. A
    ''' failure replaces the driver message with a fixed text.
    ''' </summary>
    Public Function DeleteOringMachiningInfo(ByVal OringIndex As Long) As Boolean
        Try
            Dim sqlCmdText As String = "Delete from OringMachiningInfo where OringIndex=" & OringIndex
            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Throw New Exception("OringMachiningInfo cannot be deleted as it referenced by an O-ring.")
        End Try

    End Function
    ''' <summary>
    ''' Fills the caller's table with the O-ring's machining steps in MachiningIndex order; the
    ''' index is concatenated into the SQL.
    ''' </summary>
    Public Sub GetOringMachiningInfo(ByRef oOringMachiningInfoDataTable As DataTable, ByVal oOringIndex As Long)
        Dim sqlCmdText As String = "Select MachiningInfoID, OringIndex, MachiningIndex, MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth" & _
                                    " from OringMachiningInfo" & _
                                    " where OringIndex = " & oOringIndex & _
                                    " Order by MachiningIndex"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)
        Try
            sqlAdapter.FillSchema(oOringMachiningInfoDataTable, SchemaType.Source)

            sqlAdapter.Fill(oOringMachiningInfoDataTable)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Upserts each entry keyed by OringIndex and MachiningIndex. A lookup result of -1, meaning no
    ''' row or a failed lookup, inserts; any other result updates. Entries are written one at a time
    ''' without a transaction, so an exception from the third entry leaves the first two saved. The
    ''' per-entry results are ignored and True is returned; an empty array writes nothing.
    ''' </summary>
    Public Function SetOringMachiningInfo(ByRef oOringMachiningInfo() As OringMachiningInfoProperty) As Boolean
        For i As Integer = 0 To oOringMachiningInfo.Length - 1
            Dim sqlCmdText As String = "Select MachiningInfoID from OringMachiningInfo where OringIndex=" & oOringMachiningInfo(i).OringIndex & " and MachiningIndex =" & oOringMachiningInfo(i).MachiningIndex
            If GetIntegerValueUsingCommandExecuteScalar(sqlCmdText) = -1 Then
                InsertOringMachiningInfo(oOringMachiningInfo(i))
            Else
                UpdateOringMachiningInfo(oOringMachiningInfo(i))
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' The four SET values come first and the two key values last, matching the placeholder order.
    ''' True only when exactly one row changed.
    ''' </summary>
    Private Function UpdateOringMachiningInfo(ByRef oOringMachiningInfo As OringMachiningInfoProperty) As Boolean
        Dim result As Boolean = False
        Dim sqlCmdText As String = "Update OringMachiningInfo set MachiningOperation=?, MachiningToolName=?, " & _
                                   "MachiningDiameter=?, MachiningDepth=?  where " & _
                                   "OringIndex=? and " & _
                                   "MachiningIndex=?"

        Try

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.Parameters.AddWithValue("@MachiningOperation", oOringMachiningInfo.MachiningOperation)
            sqlCmd.Parameters.AddWithValue("@MachiningToolName", oOringMachiningInfo.MachiningToolName)
            sqlCmd.Parameters.AddWithValue("@MachiningDiameter", oOringMachiningInfo.MachiningDiameter)
            sqlCmd.Parameters.AddWithValue("@MachiningDepth", oOringMachiningInfo.MachiningDepth)
            sqlCmd.Parameters.AddWithValue("@OringIndex", oOringMachiningInfo.OringIndex)
            sqlCmd.Parameters.AddWithValue("@MachiningIndex", oOringMachiningInfo.MachiningIndex)
            If sqlCmd.ExecuteNonQuery() = 1 Then result = True
        Catch ex As Exception
            Throw New FileNotFoundException("Error while updating data in Cavity Library." + vbCrLf + ex.Message)
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Parameter order follows the column list. No DbType is set, so the types follow the property
    ''' values.
    ''' </summary>
    Private Function InsertOringMachiningInfo(ByRef oOringMachiningInfo As OringMachiningInfoProperty) As Boolean
        Dim result As Boolean = False
        Dim sqlCmdText As String = "Insert into OringMachiningInfo (OringIndex, MachiningIndex, MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth)" & _
                                    "  values (?,?,?,?,?,?)"
        Try

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)

            sqlCmd.Parameters.AddWithValue("@OringIndex", oOringMachiningInfo.OringIndex)
            sqlCmd.Parameters.AddWithValue("@MachiningIndex", oOringMachiningInfo.MachiningIndex)
            sqlCmd.Parameters.AddWithValue("@MachiningOperation", oOringMachiningInfo.MachiningOperation)
            sqlCmd.Parameters.AddWithValue("@MachiningToolName", oOringMachiningInfo.MachiningToolName)
            sqlCmd.Parameters.AddWithValue("@MachiningDiameter", oOringMachiningInfo.MachiningDiameter)
            sqlCmd.Parameters.AddWithValue("@MachiningDepth", oOringMachiningInfo.MachiningDepth)
            If sqlCmd.ExecuteNonQuery() = 1 Then result = True
        Catch ex As Exception
            Throw New FileNotFoundException("Error while inserting data in Cavity Library." + vbCrLf + ex.Message)
        End Try

        Return result

    End Function
    ''' <summary>
    ''' Flattens machining rows into a string array with seven slots per row: MachiningInfoID, the
    ''' second column, MachiningIndex, operation, tool, diameter and depth. It first counts rows
    ''' with a non-empty MachiningOperation, then copies the leading MCount rows. The declared upper
    ''' bound 7 * MCount leaves one spare slot: two counted rows fill 0 to 13 and leave 14 empty. No
    ''' return type is declared, so the array is returned as Object.
    ''' </summary>
    Private Function GetMachineInfo(ByVal oDataTable As DataTable)
        Dim MCount As Integer = 0
        For Cav As Integer = 0 To oDataTable.Rows.Count - 1
            If Not oDataTable.Rows(Cav).Item("MachiningOperation") Is Nothing Then
                If Not IsDBNull(oDataTable.Rows(Cav).Item("MachiningOperation")) And oDataTable.Rows(Cav).Item("MachiningOperation") <> String.Empty Then
                    MCount = MCount + 1
                End If
            End If
        Next
        Dim arrMachineInfo(7 * MCount) As String
        For i As Integer = 0 To MCount - 1
            If Not oDataTable.Rows(i).Item("MachiningInfoID") Is Nothing Then
                arrMachineInfo(7 * i) = oDataTable.Rows(i).Item("MachiningInfoID")
            Else
                arrMachineInfo(7 * i) = "-1"
            End If
            ' Item(1) is the second column, which is OringIndex in a table filled by
            ' GetOringMachiningInfo.
            If Not oDataTable.Rows(i).Item(1) Is Nothing Then
                arrMachineInfo(7 * i + 1) = oDataTable.Rows(i).Item(1)
            Else
                arrMachineInfo(7 * i + 1) = ""
            End If
            If Not oDataTable.Rows(i).Item("MachiningIndex") Is Nothing Then
                arrMachineInfo(7 * i + 2) = oDataTable.Rows(i).Item("MachiningIndex")
            Else
                arrMachineInfo(7 * i + 2) = ""
            End If
            If Not oDataTable.Rows(i).Item("MachiningOperation") Is Nothing Then
                arrMachineInfo(7 * i + 3) = oDataTable.Rows(i).Item("MachiningOperation")
            Else
                arrMachineInfo(7 * i + 3) = ""
            End If
            If Not oDataTable.Rows(i).Item("MachiningToolName") Is Nothing Then
                arrMachineInfo(7 * i + 4) = oDataTable.Rows(i).Item("MachiningToolName")
            Else
                arrMachineInfo(7 * i + 4) = ""
            End If
            If Not oDataTable.Rows(i).Item("MachiningDiameter") Is Nothing Then
                arrMachineInfo(7 * i + 5) = oDataTable.Rows(i).Item("MachiningDiameter")
            Else
                arrMachineInfo(7 * i + 5) = ""
            End If
            If Not oDataTable.Rows(i).Item("MachiningDepth") Is Nothing Then
                arrMachineInfo(7 * i + 6) = oDataTable.Rows(i).Item("MachiningDepth")
            Else
                arrMachineInfo(7 * i + 6) = ""
            End If
        Next
        Return arrMachineInfo
    End Function
#End Region

#Region "UnderCut machining information"

    ''' <summary>
    ''' Same contract as DeleteOringMachiningInfo, for undercut machining rows. DeleteUnderCut calls
    ''' it before removing the undercut.
    ''' </summary>
    Public Function DeleteUnderCutsMachiningInfo(ByVal UnderCutIndex As Long) As Boolean
        Try
            Dim sqlCmdText As String = "Delete from UnderCutsMachiningInfo where UnderCutIndex=" & UnderCutIndex
            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Throw New Exception("UnderCutsMachiningInfo cannot be deleted as it referenced by an UnderCut.")
        End Try

    End Function
    ''' <summary>
    ''' The index arrives as a string and is bound as an Int32 parameter. Text that CInt cannot
    ''' convert raises inside the Try and is reported as a read error. Rows come back in
    ''' MachiningIndex order.
    ''' </summary>
    Public Sub GetUnderCutsMachiningInfo(ByRef oUnderCutsMachiningInfoDataTable As DataTable, ByVal oUnderCutIndex As String)
        Dim sqlCmdText As String = "Select MachiningInfoID, UnderCutIndex, MachiningIndex, MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth" & _
                                    " from UnderCutsMachiningInfo" & _
                                    " where UnderCutIndex = ?" & _
                                    " Order By MachiningIndex"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)
        Try
            sqlAdapter.SelectCommand.Parameters.AddWithValue("@UnderCutIndex", CInt(oUnderCutIndex))
            sqlAdapter.SelectCommand.Parameters("@UnderCutIndex").DbType = DbType.Int32
            sqlAdapter.FillSchema(oUnderCutsMachiningInfoDataTable, SchemaType.Source)

            sqlAdapter.Fill(oUnderCutsMachiningInfoDataTable)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Called by SetUnderCutsMachiningInfo. Parameter order follows the column list.
    ''' </summary>
    Private Function InsertUnderCutsMachiningInfo(ByRef oUnderCutsMachiningInfo As UnderCutMachiningInfoProperty) As Boolean
        Dim result As Boolean = False
        Dim sqlCmdText As String = "Insert into UnderCutsMachiningInfo (UnderCutIndex, MachiningIndex, MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth)" & _
                                    "  values (?,?,?,?,?,?)"
        Try

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)

            sqlCmd.Parameters.AddWithValue("@UnderCutIndex", oUnderCutsMachiningInfo.UnderCutIndex)
            sqlCmd.Parameters.AddWithValue("@MachiningIndex", oUnderCutsMachiningInfo.MachiningIndex)
            sqlCmd.Parameters.AddWithValue("@MachiningOperation", oUnderCutsMachiningInfo.MachiningOperation)
            sqlCmd.Parameters.AddWithValue("@MachiningToolName", oUnderCutsMachiningInfo.MachiningToolName)
            sqlCmd.Parameters.AddWithValue("@MachiningDiameter", oUnderCutsMachiningInfo.MachiningDiameter)
            sqlCmd.Parameters.AddWithValue("@MachiningDepth", oUnderCutsMachiningInfo.MachiningDepth)
            If sqlCmd.ExecuteNonQuery() = 1 Then result = True
        Catch ex As Exception
            Throw New FileNotFoundException("Error while inserting data in Cavity Library." + vbCrLf + ex.Message)
        End Try

        Return result

    End Function
    ''' <summary>
    ''' The SET values precede the key pair, as the placeholders require. Failures reuse the insert
    ''' error message.
    ''' </summary>
    Private Function UpdateUnderCutsMachiningInfo(ByRef oUnderCutsMachiningInfo As UnderCutMachiningInfoProperty) As Boolean
        Dim result As Boolean = False
        Dim sqlCmdText As String = "Update UnderCutsMachiningInfo set MachiningOperation = ?, MachiningToolName = ?, " & _
                                   "MachiningDiameter = ?, MachiningDepth = ?  where " & _
                                   "UnderCutIndex=? and " & _
                                   "MachiningIndex=?"

        Try

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.Parameters.AddWithValue("@MachiningOperation", oUnderCutsMachiningInfo.MachiningOperation)
            sqlCmd.Parameters.AddWithValue("@MachiningToolName", oUnderCutsMachiningInfo.MachiningToolName)
            sqlCmd.Parameters.AddWithValue("@MachiningDiameter", oUnderCutsMachiningInfo.MachiningDiameter)
            sqlCmd.Parameters.AddWithValue("@MachiningDepth", oUnderCutsMachiningInfo.MachiningDepth)
            sqlCmd.Parameters.AddWithValue("@UnderCutIndex", oUnderCutsMachiningInfo.UnderCutIndex)
            sqlCmd.Parameters.AddWithValue("@MachiningIndex", oUnderCutsMachiningInfo.MachiningIndex)
            If sqlCmd.ExecuteNonQuery() = 1 Then result = True
        Catch ex As Exception
            Throw New FileNotFoundException("Error while inserting data in Cavity Library." + vbCrLf + ex.Message)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Upserts each entry keyed by UnderCutIndex and MachiningIndex. InsertOnly forces an insert
    ''' for every entry, even when a row with the same key exists, which adds a second row. VB's Or
    ''' evaluates both sides, so the lookup query still runs when InsertOnly is True. Like the
    ''' O-ring version, it returns True whatever the individual results.
    ''' </summary>
    Public Function SetUnderCutsMachiningInfo(ByRef oUnderCutsMachiningInfo() As UnderCutMachiningInfoProperty, Optional ByVal InsertOnly As Boolean = False) As Boolean
        For i As Integer = 0 To oUnderCutsMachiningInfo.Length - 1
            Dim sqlCmdText As String = "Select MachiningInfoID from UnderCutsMachiningInfo where UnderCutIndex=" & oUnderCutsMachiningInfo(i).UnderCutIndex & " and MachiningIndex =" & oUnderCutsMachiningInfo(i).MachiningIndex
            If GetIntegerValueUsingCommandExecuteScalar(sqlCmdText) = -1 Or InsertOnly Then
                InsertUnderCutsMachiningInfo(oUnderCutsMachiningInfo(i))
            Else
                UpdateUnderCutsMachiningInfo(oUnderCutsMachiningInfo(i))
            End If
        Next
        Return True
    End Function
#End Region

#Region "Slots machining information"

    ''' <summary>
    ''' Same contract as the other machining deletes. DeleteSlot calls it first.
    ''' </summary>
    Public Function DeleteSlotsMachiningInfo(ByVal SlotIndex As Long) As Boolean
        Try
            Dim sqlCmdText As String = "Delete from SlotsMachiningInfo where SlotIndex=" & SlotIndex
            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Throw New Exception("SlotsMachiningInfo cannot be deleted as it referenced by a Slot")
        End Try

    End Function
    ''' <summary>
    ''' Binds the slot index as an Int32 parameter after CInt on the string argument, then fills the
    ''' rows in MachiningIndex order.
    ''' </summary>
    Public Sub GetSlotsMachiningInfoDataTable(ByRef oSlotsMachiningInfoDataTable As DataTable, ByVal oSlotIndex As String)

        Dim sqlCmdText As String = "Select MachiningInfoID, SlotIndex, MachiningIndex, MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth" & _
                                     " from SlotsMachiningInfo" & _
                                     " where SlotIndex = ?" & _
                                     " Order By MachiningIndex"
        Dim sqlAdapter As New OleDbDataAdapter(sqlCmdText, oDatabaseconn)

        Try
            sqlAdapter.SelectCommand.Parameters.AddWithValue("@SlotIndex", CInt(oSlotIndex))
            sqlAdapter.SelectCommand.Parameters("@SlotIndex").DbType = DbType.Int32
            sqlAdapter.FillSchema(oSlotsMachiningInfoDataTable, SchemaType.Source)

            sqlAdapter.Fill(oSlotsMachiningInfoDataTable)
        Catch ex As Exception
            Throw New FileNotFoundException("Error while reading data from Cavity Library." + vbCrLf + ex.Message)
        Finally
            sqlAdapter.Dispose()
            sqlAdapter = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Parameter order follows the column list, and the types follow the property values.
    ''' </summary>
    Private Function InsertSlotMachiningInfo(ByRef oSlotMachiningInfo As SlotMachiningInfoProperty) As Boolean
        Dim result As Boolean = False
        Dim sqlCmdText As String = "Insert into SlotsMachiningInfo (SlotIndex, MachiningIndex, MachiningOperation, MachiningToolName, MachiningDiameter, MachiningDepth)" & _
                                    "  values (?,?,?,?,?,?)"
        Try

            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)

            sqlCmd.Parameters.AddWithValue("@SlotIndex", oSlotMachiningInfo.SlotIndex)
            sqlCmd.Parameters.AddWithValue("@MachiningIndex", oSlotMachiningInfo.MachiningIndex)
            sqlCmd.Parameters.AddWithValue("@MachiningOperation", oSlotMachiningInfo.MachiningOperation)
            sqlCmd.Parameters.AddWithValue("@MachiningToolName", oSlotMachiningInfo.MachiningToolName)
            sqlCmd.Parameters.AddWithValue("@MachiningDiameter", oSlotMachiningInfo.MachiningDiameter)
            sqlCmd.Parameters.AddWithValue("@MachiningDepth", oSlotMachiningInfo.MachiningDepth)
            If sqlCmd.ExecuteNonQuery() = 1 Then result = True
        Catch ex As Exception
            Throw New FileNotFoundException("Error while inserting data in Cavity Library." + vbCrLf + ex.Message)
        End Try

        Return result

    End Function
    ''' <summary>
    ''' Here each parameter is typed explicitly, in placeholder order: diameter and depth as String
    ''' to match their Text(20) columns, and the key pair as Int32.
    ''' </summary>
    Private Function UpdateSlotMachiningInfo(ByRef oSlotsMachiningInfo As SlotMachiningInfoProperty) As Boolean
        Dim result As Boolean = False
        Dim sqlCmdText As String = "Update SlotsMachiningInfo set MachiningOperation = ?, MachiningToolName = ?, " & _
                                   "MachiningDiameter = ?, MachiningDepth = ?  where " & _
                                   "SlotIndex=? and " & _
                                   "MachiningIndex=?"

        Try
            Dim sqlCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            sqlCmd.Parameters.AddWithValue("@MachiningOperation", oSlotsMachiningInfo.MachiningOperation)
            sqlCmd.Parameters("@MachiningOperation").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@MachiningToolName", oSlotsMachiningInfo.MachiningToolName)
            sqlCmd.Parameters("@MachiningToolName").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@MachiningDiameter", oSlotsMachiningInfo.MachiningDiameter)
            sqlCmd.Parameters("@MachiningDiameter").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@MachiningDepth", oSlotsMachiningInfo.MachiningDepth)
            sqlCmd.Parameters("@MachiningDepth").DbType = DbType.String
            sqlCmd.Parameters.AddWithValue("@SlotIndex", oSlotsMachiningInfo.SlotIndex)
            sqlCmd.Parameters("@SlotIndex").DbType = DbType.Int32
            sqlCmd.Parameters.AddWithValue("@MachiningIndex", oSlotsMachiningInfo.MachiningIndex)
            sqlCmd.Parameters("@MachiningIndex").DbType = DbType.Int32

            If sqlCmd.ExecuteNonQuery() = 1 Then result = True
        Catch ex As Exception
            Throw New FileNotFoundException("Error while inserting data in Cavity Library." + vbCrLf + ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Upserts each entry on SlotIndex and MachiningIndex, like SetOringMachiningInfo. The result
    ''' is never changed from True.
    ''' </summary>
    Public Function SetSlotsMachiningInfo(ByRef oSlotsMachiningInfo() As SlotMachiningInfoProperty) As Boolean
        Dim result As Boolean = True
        For i As Integer = 0 To oSlotsMachiningInfo.Length - 1
            Dim sqlCmdText As String = "Select MachiningInfoID from SlotsMachiningInfo where SlotIndex=" & oSlotsMachiningInfo(i).SlotIndex & " and MachiningIndex =" & oSlotsMachiningInfo(i).MachiningIndex
            If GetIntegerValueUsingCommandExecuteScalar(sqlCmdText) = -1 Then
                InsertSlotMachiningInfo(oSlotsMachiningInfo(i))
            Else
                UpdateSlotMachiningInfo(oSlotsMachiningInfo(i))
            End If
        Next
        Return result
    End Function

#End Region

    ''' <summary>
    ''' Creates the seven library tables in one transaction. It returns True at once when
    ''' IsDatabaseUpgraded does, which happens in SQL mode or when OringGrooves is present; the
    ''' other six tables are not checked. Parents are created before the tables whose foreign keys
    ''' point at them. The two link tables also reference LibraryNameIndex (LibraryCode), which must
    ''' already exist. On failure the transaction is rolled back and an exception is thrown.
    ''' </summary>
    Public Function UpgradeDatabaseTo745() As Boolean
        Dim result As Boolean = False
        If IsDatabaseUpgraded() = True Then Return True
        Try
            ' While this transaction is pending, OleDb requires each command on the connection to
            ' carry it, which is why every CREATE command below is assigned oTrans.
            oTrans = oDatabaseconn.BeginTransaction
            ' COUNTER makes an autonumber key and Logical a yes/no column. The Text lengths cap
            ' DashNumber at 10 characters and the dimensions at 20. GrooveWidth is the only text
            ' column here that may be Null.
            Dim sqlCmdText As String = "CREATE TABLE OringGrooves " & _
                                      "(OringIndex COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                                      "IsCounterBore Logical," & _
                                      "DashNumber Text(10) Not Null," & _
                                      "OringInnerDia Text(20) Not Null," & _
                                      "OringOuterDia Text(20) Not Null," & _
                                      "OringWidth Text(20) Not Null," & _
                                      "GrooveWidth Text(20) ," & _
                                      "GrooveLength Text(20) Not Null," & _
                                      "GrooveRadius Text(20) Not Null," & _
                                      "GrooveOuterDia Text(20) Not Null)"
            Dim CreateTableCmd As New OleDbCommand(sqlCmdText, oDatabaseconn)
            CreateTableCmd.Transaction = oTrans
            CreateTableCmd.ExecuteNonQuery()
            ' Undercut dimensions are Double, unlike the O-ring dimensions, which are stored as
            ' text.
            sqlCmdText = "CREATE TABLE UnderCuts " & _
                         "(UnderCutIndex COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                         "UnderCutID Text(50) Not Null," & _
                         "UnderCutDiameter Double Not Null," & _
                         "UnderCutDepth Double Not Null," & _
                         "UnderCutHeight Double Not Null," & _
                         "UnderCutCenterOffset Double Not Null," & _
                         "UnderCutRotationAngle Double Not Null)"
            CreateTableCmd = New OleDbCommand(sqlCmdText, oDatabaseconn)
            CreateTableCmd.Transaction = oTrans
            CreateTableCmd.ExecuteNonQuery()
            ' SlotRotationAngle is the one slot column left nullable.
            sqlCmdText = "CREATE TABLE Slots " & _
                         "(SlotIndex COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                         "SlotID Text(50) Not Null," & _
                         "SlotDiameter Double Not Null," & _
                         "SlotDepth Double Not Null," & _
                         "SlotWidth Double Not Null," & _
                         "SlotRotationAngle Double)"
            CreateTableCmd = New OleDbCommand(sqlCmdText, oDatabaseconn)
            CreateTableCmd.Transaction = oTrans
            CreateTableCmd.ExecuteNonQuery()

            ' MachiningIndex is a Double, and the diameter and depth are text. FKSlotIndex ties
            ' each row to a Slots key, which is why DeleteSlot removes these rows first.
            sqlCmdText = "CREATE TABLE SlotsMachiningInfo" & _
                         " (MachiningInfoID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                         "SlotIndex Long Not Null," & _
                         "MachiningIndex Double Not Null," & _
                         "MachiningOperation Text(30) ," & _
                         "MachiningToolName Text(50)," & _
                         "MachiningDiameter Text(20)," & _
                         "MachiningDepth Text(20), " & _
                         "CONSTRAINT FKSlotIndex FOREIGN KEY (SlotIndex) REFERENCES Slots)"
            CreateTableCmd = New OleDbCommand(sqlCmdText, oDatabaseconn)
            CreateTableCmd.Transaction = oTrans
            CreateTableCmd.ExecuteNonQuery()

            sqlCmdText = "CREATE TABLE UnderCutsMachiningInfo" & _
                         " (MachiningInfoID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                         "UnderCutIndex Long Not Null," & _
                         "MachiningIndex Double Not Null," & _
                         "MachiningOperation Text(30) ," & _
                         "MachiningToolName Text(50)," & _
                         "MachiningDiameter Text(20)," & _
                         "MachiningDepth Text(20), " & _
                         "CONSTRAINT FKUnderCutIndex FOREIGN KEY (UnderCutIndex) REFERENCES UnderCuts)"
            CreateTableCmd = New OleDbCommand(sqlCmdText, oDatabaseconn)
            CreateTableCmd.Transaction = oTrans
            CreateTableCmd.ExecuteNonQuery()

            ' FKOringIndex ties O-ring machining rows to OringGrooves. The table is named
            ' ORingMachiningInfo here while the queries use OringMachiningInfo, and the database
            ' matches table names regardless of case.
            sqlCmdText = "CREATE TABLE ORingMachiningInfo" & _
                         " (MachiningInfoID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                         "ORingIndex Long Not Null," & _
                         "MachiningIndex Double Not Null," & _
                         "MachiningOperation Text(30) ," & _
                         "MachiningToolName Text(50)," & _
                         "MachiningDiameter Text(20)," & _
                         "MachiningDepth Text(20), " & _
                         "CONSTRAINT FKOringIndex FOREIGN KEY (ORingIndex) REFERENCES OringGrooves)"
            CreateTableCmd = New OleDbCommand(sqlCmdText, oDatabaseconn)
            CreateTableCmd.Transaction = oTrans
            CreateTableCmd.ExecuteNonQuery()

            ' Link table for O-rings. Both LibraryCode and OringIndex are foreign keys, so a link
            ' cannot point at a missing library or O-ring. FootprintIndex is required but is not a
            ' key.
            sqlCmdText = "CREATE TABLE CavityOringGrooves " & _
                         "(CavityOringID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                         "LibraryCode Long Not Null," & _
                         "CavityIndex Long Not Null," & _
                         "FootprintIndex Long Not Null," & _
                         "OringIndex Long Not Null," & _
                         "CONSTRAINT FKCavityOringLibraryCode FOREIGN KEY (LibraryCode) REFERENCES LibraryNameIndex (LibraryCode), " & _
                         "CONSTRAINT FKCavityOringIndex FOREIGN KEY (OringIndex) REFERENCES OringGrooves)"
            CreateTableCmd = New OleDbCommand(sqlCmdText, oDatabaseconn)
            CreateTableCmd.Transaction = oTrans
            CreateTableCmd.ExecuteNonQuery()
            ' Link table for undercuts. FKCavityUnderCutIndex is the reference that blocks
            ' deleting an undercut while it is linked.
            sqlCmdText = "CREATE TABLE CavityUnderCuts " & _
                         "(CavityUnderCutID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY," & _
                         "LibraryCode Long Not Null," & _
                         "CavityIndex Long Not Null," & _
                         "UnderCutIndex Long Not Null," & _
                         "IsBuiltInUnderCut Logical," & _
                         "CONSTRAINT FKCavityUndercutLibraryCode FOREIGN KEY (LibraryCode) REFERENCES LibraryNameIndex (LibraryCode), " & _
                         "CONSTRAINT FKCavityUnderCutIndex FOREIGN KEY (UnderCutIndex) REFERENCES UnderCuts)"
            CreateTableCmd = New OleDbCommand(sqlCmdText, oDatabaseconn)
            CreateTableCmd.Transaction = oTrans
            CreateTableCmd.ExecuteNonQuery()
            ' Commit makes all seven tables permanent together.
            oTrans.Commit()
            Return True
        Catch ex As Exception
            If Not oTrans Is Nothing Then
                ' Rollback runs only when BeginTransaction succeeded. The new exception keeps the
                ' original message after a line break.
                oTrans.Rollback()
            End If
            Throw New Exception("Error in upgrading database. Previous state restored." + vbCrLf + ex.Message)
        Finally
            ' Clearing oTrans in every outcome leaves the field Nothing outside an upgrade.
            oTrans = Nothing
        End Try
        Return result
    End Function


End Class
