' Wraps one OLE DB connection to the assembly envelope table and offers listing, adding, renaming
' and deleting envelopes, plus schema checks. The constructor must run first: it picks the Access
' file by unit, or uses the given path as a connection string when UseSqlConnection is set, and
' opens the connection that every other method reuses. CloseConn sets that connection to Nothing,
' so the other methods cannot work on the instance afterwards. EnvelopeTypeColumnExists and
' AddNewColumnIfNotExist let callers check or extend the table before reading or writing
' EnvelopeType.
Imports System.Data
Imports System.Data.OleDb


Public Class EnvelopeLibrary


    ''' <summary>
    ''' Opened once in the constructor and shared by every query and command in the class.
    ''' </summary>
    Private oDatabaseconn As OleDbConnection
    Private oUnit As String
    Private dbPath As String

    ''' <summary>
    ''' DataBasePath is a folder for Access files, or a full connection string when UseSqlConnection
    ''' is True. strUnit is compared without case, so "INCH" and "inch" both pick
    ''' InchAssemblyEnvelope, and any other unit picks MMAssemblyEnvelope.
    ''' </summary>
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String)
        dbPath = DataBasePath

        Dim obj = New SqlDataConnection(dbPath, strUnit, False)


        oUnit = strUnit
        Try

            If UseSqlConnection = False Then


                ' Ensures file names append inside the folder, e.g. "C:\Data" becomes "C:\Data\".
                If Not DataBasePath.EndsWith("\") Then
                    DataBasePath += "\"
                End If

                ' If no inch file has the current extension but an .mdb one exists, the
                ' module-wide DBExtension switches to .mdb. That change is shared, so the MM file
                ' name and later instances also use .mdb. Only the inch file is checked.
                If My.Computer.FileSystem.FileExists(DataBasePath + "InchAssemblyEnvelope" + DBExtension) = False Then
                    If My.Computer.FileSystem.FileExists(DataBasePath + "InchAssemblyEnvelope.mdb") = True Then
                        DBExtension = ".mdb"
                    End If
                End If

                If strUnit.ToLower = "Inch".ToLower Then
                    DataBasePath = DataBasePath & "InchAssemblyEnvelope" & DBExtension
                Else
                    DataBasePath = DataBasePath & "MMAssemblyEnvelope" & DBExtension
                End If

                oDatabaseconn = New OleDbConnection(DBProvider + "Data Source=" + DataBasePath + ";")


            Else
                oDatabaseconn = New OleDbConnection(dbPath)
            End If

            ' Any failure while building or opening the connection is rethrown as
            ' FileNotFoundException with the original message.
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New System.IO.FileNotFoundException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Errors from Close are ignored.
    ''' </summary>
    Public Sub CloseConn()
        Try
            oDatabaseconn.Close()
            oDatabaseconn = Nothing
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Fills collEnvelope with one entry per row, ordered by EnvelopeName, each shaped as
    ''' name@dimension@type. The array grows one slot per row with ReDim Preserve. When the table
    ''' has no rows, the array is left as passed in.
    ''' </summary>
    Public Sub GetAssEnvelopeList(ByRef collEnvelope As String())
        Dim oAdapter As New OleDb.OleDbDataAdapter("Select * from AssemblyEnvelope order by EnvelopeName", oDatabaseconn)
        Dim oDataset As New DataSet
        oAdapter.Fill(oDataset)
        Dim idx As Integer = 0

        For Each odr As DataRow In oDataset.Tables(0).Rows
            ReDim Preserve collEnvelope(idx)

            collEnvelope(idx) = ifNULLthenBlankElseSame(odr("EnvelopeName").ToString) & "@" & ifNULLthenBlankElseSame(odr("EnvelopeDimension").ToString & "@" & ifNULLthenBlankElseSame(odr("EnvelopeType").ToString))
            idx = idx + 1
        Next

    End Sub

    ''' <summary>
    ''' Selecting only this column makes a missing column surface as an OleDbException from Fill,
    ''' which is mapped to False.
    ''' </summary>
    Public Function EnvelopeTypeColumnExists() As Boolean

        Dim oAdapter As New OleDb.OleDbDataAdapter("Select EnvelopeType from AssemblyEnvelope", oDatabaseconn)
        Dim oDataset As New DataSet
        Try
            oAdapter.Fill(oDataset)
        Catch ex As OleDb.OleDbException
            Return False
        End Try

        ' An empty table still returns True. A missing column makes Fill fail, which returns
        ' False.
        If oDataset.Tables(0).Columns.Contains("EnvelopeType") Then
            Return True
        End If

    End Function

    ''' <summary>
    ''' Counting the column yields a non-null scalar only when the query runs, which means the
    ''' column is present. Otherwise the column is added as VARCHAR(200) with default Custom, and
    ''' the Access and SQL forms differ in nullability and quoting. ColumnName is placed directly
    ''' into the SQL text, so it must be a plain column identifier.
    ''' </summary>
    Public Function AddNewColumnIfNotExist(ByVal ColumnName As String) As Boolean
        Dim sqlCmdString As String
        sqlCmdString = "select count(" + ColumnName + ") from AssemblyEnvelope"

        ' A failed query reads the same as a missing column here, so the
        ' ALTER is still attempted. If it fails, the result is False.
        Dim resultObj = GetValueUsingCommandExecuteScalar(sqlCmdString)
        If resultObj IsNot Nothing Then Return True

        If UseSqlConnection = False Then
            sqlCmdString = "ALTER TABLE AssemblyEnvelope ADD " + ColumnName + " VARCHAR(200) NUll Default Custom"
        Else
            sqlCmdString = "ALTER TABLE AssemblyEnvelope ADD " + ColumnName + " VARCHAR(200) NOT NUll Default 'Custom'"
        End If

        Try
            Dim oCommand As New OleDbCommand(sqlCmdString, oDatabaseconn)
            oCommand.ExecuteNonQuery()
            Return True
        Catch ex As System.Data.OleDb.OleDbException
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the command throws. Callers
    ''' cannot tell a failed query apart from a null result.
    ''' </summary>
    Private Function GetValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Object
        Dim obj As Object
        Try
            Dim cmd As New OleDbCommand(sqlCommandText, oDatabaseconn)
            obj = cmd.ExecuteScalar()
            Return obj
        Catch ex As Exception
            obj = Nothing
            Return obj
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Inserts only when no row already has the trimmed name, so a duplicate is skipped without
    ''' notice. The command builder derives the INSERT from the SELECT * schema. Values are set by
    ''' position: column 1 receives the name, column 2 the dimension, and other columns are left
    ''' unset.
    ''' </summary>
    Public Sub AddEnvelope(ByVal EnvName As String, Optional ByVal EnvData As String = "")
        Dim DbAdapter As OleDb.OleDbDataAdapter
        Dim DbCommandBuilder As OleDb.OleDbCommandBuilder
        Dim DbDataset As DataSet
        Dim DbRow As DataRow

        If IsEnvelopeExists(EnvName) = False Then

            DbAdapter = New OleDb.OleDbDataAdapter("Select * from AssemblyEnvelope", oDatabaseconn)


            DbDataset = New DataSet
            DbAdapter.Fill(DbDataset)

            DbCommandBuilder = New OleDb.OleDbCommandBuilder(DbAdapter)

            DbRow = DbDataset.Tables(0).NewRow
            DbRow(1) = Trim(EnvName)
            DbRow(2) = EnvData
            DbDataset.Tables(0).Rows.Add(DbRow)
            DbAdapter.Update(DbDataset)
        End If
    End Sub

    ''' <summary>
    ''' Removes every row whose name equals the trimmed EnvName. Matching no row is not an error.
    ''' </summary>
    Public Sub DeleteEnvelope(ByVal EnvName As String)
        Dim oDeleteCommand As String
        oDeleteCommand = "DELETE from AssemblyEnvelope WHERE EnvelopeName=?"
        Dim oCommand As New OleDb.OleDbCommand(oDeleteCommand, oDatabaseconn)
        oCommand.Parameters.AddWithValue("EnvelopeName", Trim(EnvName))
        Dim a As Integer
        a = oCommand.ExecuteNonQuery

    End Sub

    ''' <summary>
    ''' OLE DB binds ? placeholders by position, so the parameters are added in the order of the SQL
    ''' text, and their names are only labels. Inputs that are Nothing become empty strings. Names
    ''' are not trimmed here, unlike AddEnvelope.
    ''' </summary>
    Public Sub ModifyEnvelope(ByVal oldEnvName As String, ByVal newEnvName As String, Optional ByVal EnvData As String = "", Optional ByVal EnvType As String = "")
        Dim oModifyCommand As String
        oModifyCommand = "UPDATE AssemblyEnvelope SET EnvelopeName=?,EnvelopeDimension=?,EnvelopeType=? WHERE EnvelopeName=?"
        Dim oCommand As New OleDb.OleDbCommand(oModifyCommand, oDatabaseconn)
        oCommand.Parameters.AddWithValue("NewEnvelopeName", If(newEnvName, String.Empty))
        oCommand.Parameters.AddWithValue("EnvelopeDimension", If(EnvData, String.Empty))
        oCommand.Parameters.AddWithValue("EnvelopeType", If(EnvType, String.Empty))
        oCommand.Parameters.AddWithValue("OldEnvelopeName", If(oldEnvName, String.Empty))
        Dim a As Integer
        a = oCommand.ExecuteNonQuery
    End Sub


    ''' <summary>
    ''' The trimmed name is passed as a parameter and must match exactly.
    ''' </summary>
    Private Function IsEnvelopeExists(ByVal EnvName As String) As Boolean

        Dim oedapter As New OleDb.OleDbDataAdapter("Select * from  AssemblyEnvelope where EnvelopeName=?", oDatabaseconn)
        oedapter.SelectCommand.Parameters.AddWithValue("EnvelopeName", Trim(EnvName))

        Dim oDataset As New DataSet
        oedapter.Fill(oDataset)
        IsEnvelopeExists = False
        If oDataset.Tables(0).Rows.Count > 0 Then
            IsEnvelopeExists = True
            Return IsEnvelopeExists
        Else
            IsEnvelopeExists = False
        End If
        oDataset = Nothing
        oedapter = Nothing
        Exit Function


    End Function

    ''' <summary>
    ''' Turns DBNull into an empty string and returns any other value unchanged.
    ''' </summary>
    Private Function ifNULLthenBlankElseSame(ByVal val_Renamed As Object) As Object
        If IsDBNull(val_Renamed) Then
            ifNULLthenBlankElseSame = ""
        Else
            ifNULLthenBlankElseSame = val_Renamed
        End If
    End Function


End Class
