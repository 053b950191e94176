' Wraps a single SQLite connection, opened read-write on a file that must already exist, and runs
' SQL with positional parameters in three shapes: rows as a DataTable, one value, or a count of
' changed rows. The constructor never throws; a failed open is kept in ErrorInDataConnection and
' ErrorMessage, and each later query then throws InvalidOperationException with that message.
' MakeCommand is the one place where values are bound, so Table, Scalar, Exec, GetSchema and NewID
' all share its parameter rules.
Imports Microsoft.Data.Sqlite
''' <summary>
''' One open library file (an SQLite file under the .mdb name the library uses). Every query takes
''' its values as parameters @p0, @p1, ...; an array value is expanded to a list for IN (@pN).
''' </summary>
Public Class HyDrawDataBase
    Implements IDisposable
    Private oConnection As SqliteConnection
    Public ErrorInDataConnection As Boolean = False
    Public ErrorMessage As String = String.Empty

    Public Sub New(ByVal FilePath As String)
        Try
            ' Callers build paths with backslashes; swapping them for the platform separator lets
            ' the same path open where the separator is '/'.
            Dim sPath As String = FilePath.Replace("\"c, IO.Path.DirectorySeparatorChar)
            ' Throwing inside the Try stores a message naming the file in ErrorMessage, in place
            ' of a lower-level open error.
            If Not IO.File.Exists(sPath) Then Throw New IO.FileNotFoundException("Library file not found: " & FilePath, FilePath)
            oConnection = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = sPath, .Mode = SqliteOpenMode.ReadWrite}.ToString)
            oConnection.Open()
        Catch ex As Exception
            ErrorInDataConnection = True
            ErrorMessage = ex.Message
            oConnection = Nothing
        End Try
    End Sub

    Private Function MakeCommand(ByVal Sql As String, ByVal Values() As Object) As SqliteCommand
        If oConnection Is Nothing Then Throw New InvalidOperationException(ErrorMessage)
        Dim oCmd As SqliteCommand = oConnection.CreateCommand()
        ' Values(i) binds to @pi, so the array index is the parameter number. Example: Values {5,
        ' {"a","b"}} binds @p0=5 and rewrites IN (@p1) to IN (@p1_0,@p1_1).
        For i As Integer = (If(Values Is Nothing, 0, Values.Length)) - 1 To 0 Step -1
            Dim oValue As Object = Values(i)
            If TypeOf oValue Is Array AndAlso Not TypeOf oValue Is String Then
                Dim Names As New List(Of String)
                Dim k As Integer = 0
                For Each oItem As Object In CType(oValue, Array)
                    Names.Add("@p" & i & "_" & k)
                    oCmd.Parameters.AddWithValue("@p" & i & "_" & k, If(oItem, DBNull.Value))
                    k += 1
                Next
                ' An empty array becomes IN (NULL), which matches no row, in place of the invalid
                ' IN ().
                If Names.Count = 0 Then Names.Add("NULL")
                ' The \b boundary keeps @p1 from also matching @p10 or the generated @p1_0 names.
                Sql = Text.RegularExpressions.Regex.Replace(Sql, "@p" & i & "\b", String.Join(",", Names))
            Else
                ' Nothing is bound as DBNull.Value, so a missing value reaches SQLite as NULL.
                oCmd.Parameters.AddWithValue("@p" & i, If(oValue, DBNull.Value))
            End If
        Next
        oCmd.CommandText = Sql
        Return oCmd
    End Function

    Public Function Table(ByVal Sql As String, ParamArray Values() As Object) As DataTable
        Dim oTable As New DataTable
        Using oCmd As SqliteCommand = MakeCommand(Sql, Values)
            Using oReader As SqliteDataReader = oCmd.ExecuteReader()
                For i As Integer = 0 To oReader.FieldCount - 1
                    ' Columns are typed Object, so each cell keeps the type the reader gives it,
                    ' such as Int64, Double or String, with DBNull for NULL.
                    oTable.Columns.Add(oReader.GetName(i), GetType(Object))
                Next
                While oReader.Read()
                    Dim Items(oReader.FieldCount - 1) As Object
                    oReader.GetValues(Items)
                    oTable.Rows.Add(Items)
                End While
            End Using
        End Using
        Return oTable
    End Function

    Public Function Scalar(ByVal Sql As String, ParamArray Values() As Object) As Object
        Using oCmd As SqliteCommand = MakeCommand(Sql, Values)
            Dim oValue As Object = oCmd.ExecuteScalar()
            ' No row and a NULL value both come back as Nothing.
            Return If(oValue Is DBNull.Value, Nothing, oValue)
        End Using
    End Function

    Public Function Exec(ByVal Sql As String, ParamArray Values() As Object) As Integer
        Using oCmd As SqliteCommand = MakeCommand(Sql, Values)
            Return oCmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Only the "Tables" collection: restriction 2 is the table name.</summary>
    Public Function GetSchema(ByVal CollectionName As String, ByVal Restrictions() As String) As DataTable
        Dim sName As String = If(Restrictions IsNot Nothing AndAlso Restrictions.Length > 2, Restrictions(2), Nothing)
        ' A NULL name, which is what shorter restrictions give, lists every table.
        Return Table("SELECT NULL AS TABLE_CATALOG, NULL AS TABLE_SCHEMA, name AS TABLE_NAME, 'TABLE' AS TABLE_TYPE FROM sqlite_master WHERE type='table' AND (@p0 IS NULL OR name=@p0)", sName)
    End Function

    Public Function NewID(ByVal TableName As String, ByVal IDColumn As String) As Integer
        ' One more than the largest ID, or 1 for an empty table. Example: IDs 3 and 7 give 8.
        Return CInt(Scalar("SELECT IFNULL(MAX(" & IDColumn & "),0)+1 FROM " & TableName))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If oConnection IsNot Nothing Then oConnection.Dispose()
        ' Clearing the field makes a second Dispose do nothing.
        oConnection = Nothing
    End Sub
End Class
