Imports System.Data.OleDb
Imports System.IO
''' <summary>
''' Holds one open OLE DB connection to an AssemblyEnvelope table and runs every list, add, rename,
''' change, delete and column check through it. A constructor must run first to open the connection,
''' and CloseConn ends its use. The connection is either an Inch or MM Access file in a folder, or,
''' when Common_Data.UseSqlConnection is set, the given path used as a connection string. Entries
''' come back as name@dimension@type strings, are added only under a name not already present, and
''' are updated or deleted by name through positional parameters.
''' </summary>
Public Class EnvelopeLibrary
    Dim oDatabaseconn As OleDb.OleDbConnection
    Dim oUnit As String
    Dim dbPath As String
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String, ByVal UseSQLDB As Boolean, ByVal SQLDbParam As VESTMDToolsSqlSetting)
        dbPath = DataBasePath
        Dim sqlDB As New SqlDataConnection(dbPath, strUnit, UseSQLDB, SQLDbParam)
        oUnit = strUnit
        Try
            ' In SQL mode the folder logic is skipped and the untouched dbPath is handed to
            ' OleDbConnection as the full connection string.
            If Common_Data.UseSqlConnection = False Then
                If Not DataBasePath.EndsWith("\") Then
                    DataBasePath = DataBasePath & "\"
                End If

                ' Only the Inch file name is probed, and DBExtension is shared state, so finding
                ' an Inch .mdb also switches the MM file to .mdb.
                If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchAssemblyEnvelope" & DBExtension) Then
                    If My.Computer.FileSystem.FileExists(DataBasePath & "InchAssemblyEnvelope.mdb") = True Then
                        DBExtension = ".mdb"
                    End If
                End If

                ' The unit test ignores case, so "INCH" or "inch" pick the Inch file and any other
                ' text picks the MM file; for example, "C:\Lib" with unit "mm" and a resolved
                ' extension of ".mdb" becomes "C:\Lib\MMAssemblyEnvelope.mdb".
                If strUnit.ToLower = "Inch".ToLower Then
                    DataBasePath = DataBasePath & "InchAssemblyEnvelope" & DBExtension
                Else
                    DataBasePath = DataBasePath & "MMAssemblyEnvelope" & DBExtension
                End If
                ' OLE DB Services = -4 is passed to the ACE provider along with the resolved file
                ' path.
                oDatabaseconn = New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")
            Else
                oDatabaseconn = New OleDb.OleDbConnection(dbPath)
            End If
            ' Any failure, whether building the path, creating or opening the connection, is
            ' rethrown as FileNotFoundException carrying only the original message.
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New FileNotFoundException(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same path and unit steps as the other constructor; only the SqlDataConnection is
    ''' built from the two arguments.
    ''' </summary>
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String)
        dbPath = DataBasePath
        Dim sqlDB As New SqlDataConnection(dbPath, strUnit)
        oUnit = strUnit
        Try
            If Common_Data.UseSqlConnection = False Then
                If Not DataBasePath.EndsWith("\") Then
                    DataBasePath = DataBasePath & "\"
                End If

                If Not My.Computer.FileSystem.FileExists(DataBasePath & "InchAssemblyEnvelope" & DBExtension) Then
                    If My.Computer.FileSystem.FileExists(DataBasePath & "InchAssemblyEnvelope.mdb") = True Then
                        DBExtension = ".mdb"
                    End If
                End If

                If strUnit.ToLower = "Inch".ToLower Then
                    DataBasePath = DataBasePath & "InchAssemblyEnvelope" & DBExtension
                Else
                    DataBasePath = DataBasePath & "MMAssemblyEnvelope" & DBExtension
                End If
                oDatabaseconn = New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")
            Else
                oDatabaseconn = New OleDb.OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New FileNotFoundException(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Errors are swallowed, so calling this twice does not throw even though the second call finds
    ''' the connection already set to Nothing.
    ''' </summary>
    Public Sub CloseConn()
        Try
            oDatabaseconn.Close()
            oDatabaseconn = Nothing
        Catch ex As Exception

        End Try
    End Sub
    ' Get all Envelopes
    Public Sub GetAssEnvelopeList(ByRef collEnvelope() As String)
        Dim oDataAdapterEnvelope As New  _
            OleDb.OleDbDataAdapter("Select * from AssemblyEnvelope order by EnvelopeName", oDatabaseconn)
        Dim oDataEnv As New DataSet
        oDataAdapterEnvelope.Fill(oDataEnv)
        Dim iEnvCnt As Integer = 0
        ' For all rows in AssemblyEnvelope Table do
        For Each row As DataRow In oDataEnv.Tables(0).Rows
            ' The array grows by one per row, so with no rows it stays exactly as the caller
            ' passed it.
            ReDim Preserve collEnvelope(iEnvCnt)
            ' Each entry joins three fields with "@"; a row with name E1, dimension 2x3 and type
            ' Custom gives "E1@2x3@Custom".
            collEnvelope(iEnvCnt) = ifNULLthenBlankElseSame(row.Item("EnvelopeName").ToString) _
                & "@" & ifNULLthenBlankElseSame(row.Item("EnvelopeDimension").ToString & "@" & ifNULLthenBlankElseSame(row.Item("EnvelopeType").ToString))
            iEnvCnt = iEnvCnt + 1
        Next
    End Sub
    Public Function EnvelopeTypeColumnExists() As Boolean
        Dim oDataAdapterEnvelope As New  _
        OleDb.OleDbDataAdapter("Select EnvelopeType from AssemblyEnvelope", oDatabaseconn)
        Dim oDataEnv As New DataSet
        Try
            oDataAdapterEnvelope.Fill(oDataEnv)
        Catch ex As OleDb.OleDbException
            Return False
        End Try
        Dim iEnvCnt As Integer = 0
        ' An empty table still gives True, and a missing column makes Fill fail, which gives False.
        If oDataEnv.Tables(0).Columns.Contains("EnvelopeType") Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function AddNewColumnIfNotExist(ByVal ColumnName As String) As Boolean
        Dim strSql As String = "select count(" & ColumnName & ") from AssemblyEnvelope"
        Dim oobj As Object
        ' A Nothing result, from a failed query, leads on to the ALTER; any other value counts as
        ' the column existing.
        oobj = GetValueUsingCommandExecuteScalar(strSql)
        If Not oobj Is Nothing Then Return True
        ' Access receives the default Custom unquoted and the column as nullable, while SQL
        ' receives 'Custom' quoted and NOT NULL.
        If UseSqlConnection = False Then
            strSql = "ALTER TABLE AssemblyEnvelope ADD " & ColumnName & " VARCHAR(200) NUll Default Custom"
        Else
            strSql = "ALTER TABLE AssemblyEnvelope ADD " & ColumnName & " VARCHAR(200) NOT NUll Default 'Custom'"
        End If
        Dim oCmd As OleDb.OleDbCommand
        Try
            oCmd = New OleDb.OleDbCommand(strSql, oDatabaseconn)
            oCmd.ExecuteNonQuery()
            oCmd = Nothing

            Return True
        Catch ex As OleDb.OleDbException

            Return False
        End Try
    End Function
    'Used to get Scalar values from the DB like count, sum, max, etc..
    Private Function GetValueUsingCommandExecuteScalar(ByVal sqlCommandText As String) As Object
        Dim sqlcom As OleDbCommand
        Try
            sqlcom = New OleDbCommand(sqlCommandText, oDatabaseconn)
            Return sqlcom.ExecuteScalar()
        Catch ex As Exception
            ' Every exception, including a bad column name in the query text, becomes Nothing,
            ' which callers cannot tell apart from an empty result.
            Return Nothing
        Finally
            sqlcom = Nothing
        End Try
    End Function
    Public Sub AddEnvelope(ByVal EnvName As String, Optional ByVal EnvData As String = "")
        ' A duplicate name is skipped silently, with the existence check comparing the trimmed
        ' name.
        If IsEnvelopeExists(EnvName) = True Then Exit Sub
        Dim oDataAdapterEnvelope As New  _
                  OleDb.OleDbDataAdapter("Select * from AssemblyEnvelope", oDatabaseconn)
        Dim oDataEnv As New DataSet
        oDataAdapterEnvelope.Fill(oDataEnv)
        ' The command builder derives the INSERT that Update runs from the adapter's SELECT.
        Dim oCmdB As OleDb.OleDbCommandBuilder = _
            New OleDb.OleDbCommandBuilder(oDataAdapterEnvelope)
        Dim newRow As DataRow
        newRow = oDataEnv.Tables(0).NewRow()
        ' Columns are filled by position, name into the second and data into the third, so this
        ' depends on the table's column order.
        newRow.Item(1) = Trim(EnvName)
        newRow.Item(2) = EnvData
        oDataEnv.Tables(0).Rows.Add(newRow)
        oDataAdapterEnvelope.Update(oDataEnv)
    End Sub
    Public Sub DeleteEnvelope(ByVal EnvName As String)
        ' OLE DB binds ? markers by position, so the "@EnvelopeName" label is not used to match;
        ' every row with the trimmed name is removed, and no match deletes nothing.
        Dim strSelect As String = "DELETE from AssemblyEnvelope WHERE EnvelopeName=?"
        Dim oCmdDelete As New OleDb.OleDbCommand(strSelect, oDatabaseconn)
        oCmdDelete.Parameters.AddWithValue("@EnvelopeName", Trim(EnvName))
        oCmdDelete.ExecuteNonQuery()
    End Sub
    Public Sub ModifyEnvelope(ByVal oldEnvName As String, ByVal newEnvName As String, Optional ByVal EnvData As String = "", Optional ByVal EnvType As String = "")
        Dim strSelect As String = "UPDATE AssemblyEnvelope " & _
                                 "SET EnvelopeName=?" & _
                                 ",EnvelopeDimension=?," & _
                                 "EnvelopeType=?" & _
                                 " WHERE EnvelopeName=?"
        Dim oCmdModify As New  _
          OleDb.OleDbCommand(strSelect, oDatabaseconn)
        ' Parameters must be added in the same order as the ? markers: new name, dimension, type,
        ' then old name.
        oCmdModify.Parameters.AddWithValue("@NewEnvelopeName", If(newEnvName, ""))
        ' Nothing becomes an empty string, so leaving out EnvData or EnvType blanks those columns
        ' rather than keeping their current values.
        oCmdModify.Parameters.AddWithValue("@EnvelopeDimension", If(EnvData, ""))
        oCmdModify.Parameters.AddWithValue("@EnvelopeType", If(EnvType, ""))
        oCmdModify.Parameters.AddWithValue("@OldEnvelopeName", If(oldEnvName, ""))
        oCmdModify.ExecuteNonQuery()
    End Sub
    Private Function IsEnvelopeExists(ByVal EnvName As String) As Boolean
        Dim oDataAdapterEnvelope As OleDb.OleDbDataAdapter = _
   New OleDb.OleDbDataAdapter("Select * from  AssemblyEnvelope where EnvelopeName=?", oDatabaseconn)
        ' The trimmed name is matched, so " E1 " is found as E1.
        oDataAdapterEnvelope.SelectCommand.Parameters.AddWithValue("@EnvelopeName", Trim(EnvName))
        Dim oDataEnv As New DataSet
        oDataAdapterEnvelope.Fill(oDataEnv)
        IsEnvelopeExists = False
        If oDataEnv.Tables(0).Rows.Count > 0 Then
            IsEnvelopeExists = True
        Else
            IsEnvelopeExists = False
        End If
        oDataAdapterEnvelope = Nothing
        oDataEnv = Nothing
    End Function
    Private Function ifNULLthenBlankElseSame(ByVal val As Object) As Object
        ' DBNull becomes "" and any other value is returned unchanged.
        If IsDBNull(val) = True Then
            ifNULLthenBlankElseSame = ""
        Else
            ifNULLthenBlankElseSame = val
        End If
    End Function
End Class
