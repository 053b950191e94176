Imports System.IO
''' <summary>
''' Each instance holds one open OleDb connection, made in the constructor and never closed
''' here. Every public method runs its queries on that connection and checks a cavity through
''' IsCavityExists first. The PlugFilePath table is treated as holding one shared folder row,
''' and each ConPlugTable row links a cavity name to that row's ID.
''' </summary>
Public Class PlugLibrary
    ''' <summary>
    ''' Opened at the end of either constructor and used by every method afterwards, so a method
    ''' called after a failed construction has no connection to use.
    ''' </summary>
    Dim oDatabaseconn As OleDb.OleDbConnection
    Dim oUnit As String
    ''' <summary>
    ''' Holds the path exactly as the caller passed it, before any backslash or file name is
    ''' added; in SQL mode it is the whole connection string.
    ''' </summary>
    Dim dbPath As String

    ''' <summary> 
    ''' Sets db Path And Unit and opens the Inch or MM plug library database.
    ''' </summary> 
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String, ByVal UseSQLDB As Boolean, ByVal SQLDbParam As VESTMDToolsSqlSetting)
        ' The shared Common_Data.UseSqlConnection flag is read only after SqlDataConnection
        ' has been built with the same arguments.
        dbPath = DataBasePath
        Dim ObjSQL As New SqlDataConnection(dbPath, strUnit, UseSQLDB, SQLDbParam, False)
        Try
            If Common_Data.UseSqlConnection = True Then
                oDatabaseconn = New OleDb.OleDbConnection(dbPath)
                ' The jump skips all Access file-name building, so in SQL mode strUnit and the
                ' extension check have no effect.
                GoTo CONNECT_DB
            End If
            If DataBasePath.EndsWith("\") = False Then
                DataBasePath = DataBasePath + "\"
            End If
            ' If the inch file is missing with the current shared extension but an inch .mdb
            ' file exists, the shared extension becomes .mdb. That change also applies to the
            ' MM file name and stays in place for later instances.
            If My.Computer.FileSystem.FileExists(DataBasePath + "INCHVESTMDToolsPLUGLibrary" & Common_Data.DBExtension) = False Then
                If My.Computer.FileSystem.FileExists(DataBasePath + "INCHVESTMDToolsPLUGLibrary.mdb") Then
                    Common_Data.DBExtension = ".mdb"
                End If
            End If
            ' The comparison ignores case, so "INCH" opens the inch file; any other unit,
            ' including "mm" or an empty string, opens the MM file. For example, "C:\Lib" with
            ' "mm" becomes "C:\Lib\MMVESTMDToolsPLUGLibrary" followed by the extension.
            If strUnit.ToLower = "Inch".ToLower Then
                DataBasePath = DataBasePath & "INCHVESTMDToolsPLUGLibrary" & Common_Data.DBExtension
            Else
                DataBasePath = DataBasePath & "MMVESTMDToolsPLUGLibrary" + Common_Data.DBExtension
            End If
            oDatabaseconn = New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;Data Source=" + DataBasePath + ";")
CONNECT_DB:
            oDatabaseconn.Open()
        Catch ex As Exception
            ' Every failure is rethrown as FileNotFoundException carrying only the original
            ' message, so callers see a missing-file error even for a bad unit string or a
            ' provider error.
            Throw New IO.FileNotFoundException(ex.Message)
        End Try
    End Sub
    ''' <summary> 
    ''' Sets db Path And Unit and opens the Inch or MM plug library database.
    ''' </summary> 
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String)
        dbPath = DataBasePath
        ' Same steps as the four-argument constructor, except SqlDataConnection gets no SQL
        ' flag or settings object.
        Dim ObjSQL As New SqlDataConnection(dbPath, strUnit, False)
        Try
            If Common_Data.UseSqlConnection = True Then
                oDatabaseconn = New OleDb.OleDbConnection(dbPath)
                GoTo CONNECT_DB
            End If
            If DataBasePath.EndsWith("\") = False Then
                DataBasePath = DataBasePath + "\"
            End If
            If My.Computer.FileSystem.FileExists(DataBasePath + "INCHVESTMDToolsPLUGLibrary" & Common_Data.DBExtension) = False Then
                If My.Computer.FileSystem.FileExists(DataBasePath + "INCHVESTMDToolsPLUGLibrary.mdb") Then
                    Common_Data.DBExtension = ".mdb"
                End If
            End If
            If strUnit.ToLower = "Inch".ToLower Then
                DataBasePath = DataBasePath & "INCHVESTMDToolsPLUGLibrary" & Common_Data.DBExtension
            Else
                DataBasePath = DataBasePath & "MMVESTMDToolsPLUGLibrary" + Common_Data.DBExtension
            End If
            oDatabaseconn = New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;OLE DB Services = -4;Data Source=" + DataBasePath + ";")
CONNECT_DB:
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New IO.FileNotFoundException(ex.Message)
        End Try
    End Sub
    ''' <summary> 
    ''' Set's FilePath of plug according to cavity Name
    ''' </summary> 
    ''' <param name="CavityName">Cavity Name for which filepath is to set</param> 
    ''' <param name="FilePath">Cavity's Plug File path to set</param> 
    Public Sub SetFilePath(ByVal CavityName As String, ByVal FilePath As String)
        ' GetFileInfo only splits the path into folder and file name. For example,
        ' "D:\Plugs\C1.prt" gives the folder "D:\Plugs" and the name "C1.prt".
        Dim d As FileInfo = My.Computer.FileSystem.GetFileInfo(FilePath)
        Dim FileName As String = d.Name
        Dim FolderPath As String = d.DirectoryName
        Dim FolderID As Integer
        Dim Row As DataRow
        Dim dataAdapter As OleDb.OleDbDataAdapter
        Dim SQLquery As String = "Select * from PlugFilePath"
        dataAdapter = New OleDb.OleDbDataAdapter(SQLquery, oDatabaseconn)
        ' The command builder lets Update generate the INSERT or UPDATE statement for the
        ' changed table; without it, Update has no command to run.
        Dim cmdbuilder As New OleDb.OleDbCommandBuilder(dataAdapter)
        Dim dtset As New DataSet
        dataAdapter.Fill(dtset)
        ' Only one folder row is kept: the first row is overwritten, and a row is added only
        ' when the table is empty. Overwriting keeps that row's ID, so every cavity already
        ' linked to it now points at the new folder.
        If dtset.Tables(0).Rows.Count > 0 Then
            dtset.Tables(0).Rows.Item(0)("Filepath") = FolderPath
        Else
            Row = dtset.Tables(0).NewRow()
            Row("Filepath") = FolderPath
            dtset.Tables(0).Rows.Add(Row)
        End If
        dataAdapter.Update(dtset)
        dataAdapter = Nothing
        dtset = Nothing
        cmdbuilder = Nothing
        ' The ID is looked up again by the folder text because the new or changed row's ID is
        ' not read back into the DataSet after Update.
        SQLquery = "Select * from PlugFilePath Where FilePath=?"
        dataAdapter = New OleDb.OleDbDataAdapter(SQLquery, oDatabaseconn)
        dataAdapter.SelectCommand.Parameters.AddWithValue("FilePath", If(FolderPath, ""))
        dtset = New DataSet
        dataAdapter.Fill(dtset)
        ' Rows(0) throws if no row matches the folder text that was just written.
        FolderID = dtset.Tables(0).Rows(0).Item("ID")
        dataAdapter = Nothing
        dtset = Nothing

        'Check cavityName is exist then update no need to add new entry
        If IsCavityExists(CavityName) Then
            dataAdapter = New OleDb.OleDbDataAdapter("Select * from ConPlugTable where CavityNames =?", oDatabaseconn)
            dataAdapter.SelectCommand.Parameters.AddWithValue("CavityNames", Trim(CavityName))
            dtset = New DataSet
            cmdbuilder = New OleDb.OleDbCommandBuilder(dataAdapter)
            dataAdapter.Fill(dtset, "ConPlugTable")
            Dim rw As DataRow = dtset.Tables("ConPlugTable").Rows(0)
            rw.Item("FolderID") = FolderID
            rw.Item("CavityNames") = Trim(CavityName)
            ' The file name is stored with a leading backslash so that GetFilePath can join it
            ' straight onto the stored folder. For example, "D:\Plugs" and "\C1.prt" give
            ' "D:\Plugs\C1.prt".
            rw.Item("PlugModel") = "\" + FileName
            dtset.Tables("ConPlugTable").Rows(0).ItemArray = rw.ItemArray
            dataAdapter.Update(dtset, "ConPlugTable")
        Else
            'Main table fields name:FolderID,CavityNames,PlugModel
            SQLquery = "Select * from ConPlugTable"
            dataAdapter = New OleDb.OleDbDataAdapter(SQLquery, oDatabaseconn)
            dtset = New DataSet
            cmdbuilder = New OleDb.OleDbCommandBuilder(dataAdapter)
            dataAdapter.Fill(dtset)
            Row = dtset.Tables(0).NewRow()
            Row("FolderID") = FolderID
            Row("CavityNames") = Trim(CavityName)
            Row("PlugModel") = "\" + FileName
            dtset.Tables(0).Rows.Add(Row)
            dataAdapter.Update(dtset)
        End If
        dataAdapter = Nothing
        dtset = Nothing
    End Sub

    ''' <summary> 
    ''' Set's FilePath of plug according to cavity Name
    ''' </summary> 
    ''' <param name="CavityName">Cavity Name for which filepath is to set</param> 
    ''' <param name="DirectoryName">Cavity's Plug File folder path to set</param> 
    ''' <param name="Filename">CavityPlug file name</param> 
    Public Sub SetFilePath(ByVal CavityName As String, ByVal DirectoryName As String, ByVal Filename As String)
        Dim Row As DataRow
        Dim dataAdapter As OleDb.OleDbDataAdapter
        Dim SQLquery As String = "Select * from PlugFilePath"
        dataAdapter = New OleDb.OleDbDataAdapter(SQLquery, oDatabaseconn)
        Dim cmdbuilder As New OleDb.OleDbCommandBuilder(dataAdapter)
        Dim dtset As New DataSet
        dataAdapter.Fill(dtset)
        If dtset.Tables(0).Rows.Count > 0 Then
            ' The single shared folder row gets DirectoryName as given; a trailing backslash
            ' here would give a double backslash once PlugModel is appended.
            dtset.Tables(0).Rows.Item(0)("Filepath") = DirectoryName
        Else
            Row = dtset.Tables(0).NewRow()
            Row("Filepath") = DirectoryName
            dtset.Tables(0).Rows.Add(Row)
        End If
        dataAdapter.Update(dtset)
        dataAdapter = Nothing
        dtset = Nothing
        cmdbuilder = Nothing

        SQLquery = "Select * from PlugFilePath Where FilePath=?"
        dataAdapter = New OleDb.OleDbDataAdapter(SQLquery, oDatabaseconn)
        dataAdapter.SelectCommand.Parameters.AddWithValue("FilePath", If(DirectoryName, ""))
        dtset = New DataSet
        dataAdapter.Fill(dtset)
        Dim FolderID As Integer = dtset.Tables(0).Rows(0).Item("ID")
        dataAdapter = Nothing
        dtset = Nothing

        'Check cavityName is exist then update no need to add new entry
        If IsCavityExists(CavityName) Then
            dataAdapter = New OleDb.OleDbDataAdapter("Select * from ConPlugTable where CavityNames =?", oDatabaseconn)
            dataAdapter.SelectCommand.Parameters.AddWithValue("CavityNames", Trim(CavityName))
            dtset = New DataSet
            cmdbuilder = New OleDb.OleDbCommandBuilder(dataAdapter)
            dataAdapter.Fill(dtset, "ConPlugTable")
            Dim rw As DataRow = dtset.Tables("ConPlugTable").Rows(0)
            rw.Item("FolderID") = FolderID
            rw.Item("CavityNames") = Trim(CavityName)
            ' The leading backslash keeps stored names in the same form as the other overload.
            rw.Item("PlugModel") = "\" + Filename
            dtset.Tables("ConPlugTable").Rows(0).ItemArray = rw.ItemArray
            dataAdapter.Update(dtset, "ConPlugTable")
        Else
            'Main table fields name:FolderID,CavityNames,PlugModel
            SQLquery = "Select * from ConPlugTable"
            dataAdapter = New OleDb.OleDbDataAdapter(SQLquery, oDatabaseconn)
            dtset = New DataSet
            cmdbuilder = New OleDb.OleDbCommandBuilder(dataAdapter)
            dataAdapter.Fill(dtset)
            Row = dtset.Tables(0).NewRow()
            Row("FolderID") = FolderID
            Row("CavityNames") = Trim(CavityName)
            Row("PlugModel") = "\" + Filename
            dtset.Tables(0).Rows.Add(Row)
            dataAdapter.Update(dtset)
        End If
        dataAdapter = Nothing
        dtset = Nothing
    End Sub
    ''' <summary> 
    ''' Gets Filepath of plug of particular cavity
    ''' </summary> 
    ''' <param name="CavityName">Cavity Name for which to get filepath</param> 
    Public Function GetFilePath(ByVal CavityName As String) As String
        ' A cavity with no row returns an empty string instead of throwing.
        If IsCavityExists(CavityName) Then
            Dim FolderCode As Integer
            Dim PlugModel As String
            Dim FolderPath As String
            Dim SqlQuery As String = "Select * from ConPlugTable Where CavityNames=?"
            Dim dataAdapter As OleDb.OleDbDataAdapter
            dataAdapter = New OleDb.OleDbDataAdapter(SqlQuery, oDatabaseconn)
            ' The name is trimmed here, the same way IsCavityExists trims it, so the two
            ' lookups match the same rows.
            dataAdapter.SelectCommand.Parameters.AddWithValue("CavityNames", Trim(CavityName))
            Dim dtset As New DataSet
            dataAdapter.Fill(dtset)
            FolderCode = dtset.Tables(0).Rows(0).Item("FolderID")
            PlugModel = dtset.Tables(0).Rows(0).Item("PlugModel")
            dataAdapter = Nothing
            dtset = Nothing
            ' FolderCode is an Integer, so joining it into the query text gives a plain
            ' numeric filter.
            SqlQuery = "Select * from PlugFilePath Where ID=" & FolderCode
            dataAdapter = New OleDb.OleDbDataAdapter(SqlQuery, oDatabaseconn)
            dtset = New DataSet
            dataAdapter.Fill(dtset)
            FolderPath = dtset.Tables(0).Rows(0).Item("FilePath")
            ' Joins the stored folder and the backslash-prefixed model name with no separator
            ' check.
            Return FolderPath + PlugModel
        End If
        Return ""
    End Function

    ''' <summary> 
    ''' Removes Filepath of particular cavity
    ''' </summary> 
    ''' <param name="cavityName">Cavity Name for which to remove filepath</param> 
    Public Sub RemoveFilePath(ByVal cavityName As String)
        ' Removing a cavity that is not in the table does nothing.
        If IsCavityExists(cavityName) Then
            Dim SQLquery As String = ""
            SQLquery = "DELETE from ConPlugTable WHERE CavityNames = ?"
            Dim command1 As OleDb.OleDbCommand = New OleDb.OleDbCommand(SQLquery, oDatabaseconn)
            command1.Parameters.AddWithValue("CavityNames", Trim(cavityName))
            ' Only the cavity's link row is deleted. The shared folder row in PlugFilePath
            ' stays, because other cavities may reference it.
            command1.ExecuteNonQuery()
        End If
    End Sub

    'Function to Check whether cavity exist or not
    Private Function IsCavityExists(ByVal CavityName As String) As Boolean
        Dim dataAdapter As OleDb.OleDbDataAdapter
        Dim dtset As DataSet
        Dim isExist As Boolean
        dataAdapter = New OleDb.OleDbDataAdapter("Select * from  ConPlugTable where CavityNames=?", oDatabaseconn)
        dataAdapter.SelectCommand.Parameters.AddWithValue("CavityNames", Trim(CavityName))
        dtset = New DataSet
        dataAdapter.Fill(dtset)
        isExist = False
        If dtset.Tables(0).Rows.Count > 0 Then
            isExist = True
        Else
            isExist = False
        End If
        dataAdapter = Nothing
        dtset = Nothing
        Return isExist
    End Function

    ''' <summary> 
    ''' Gets plug Folder path
    ''' </summary> 
    Public Function GetFolderPath() As String

        Try
            Dim dataAdapter As OleDb.OleDbDataAdapter
            Dim dtset As DataSet
            Dim pathString As String
            Dim folderId As Integer

            Dim SqlQuery As String = "Select * from ConPlugTable"
            dataAdapter = New OleDb.OleDbDataAdapter(SqlQuery, oDatabaseconn)
            dtset = New DataSet
            dataAdapter.Fill(dtset)
            ' With no cavity rows, Rows(0) throws, and the Catch turns that into an empty
            ' string.
            folderId = dtset.Tables(0).Rows(0).Item("FolderID")
            dataAdapter = Nothing
            dtset = Nothing
            SqlQuery = "Select * from PlugFilePath Where ID=" & folderId
            dataAdapter = New OleDb.OleDbDataAdapter(SqlQuery, oDatabaseconn)
            dtset = New DataSet
            dataAdapter.Fill(dtset)
            ' ToString and Trim turn a null field into an empty string and strip padding from
            ' the stored text.
            pathString = dtset.Tables(0).Rows(0).Item("FilePath").ToString.Trim
            dataAdapter = Nothing
            dtset = Nothing
            Return pathString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary> 
    ''' Set's plug's Folder path
    ''' </summary> 
    ''' <param name="folderPath">Folder path to set</param> 
    Public Sub SetFolderPath(ByVal folderPath As String)
        Dim Row As DataRow
        Dim dataAdapter As OleDb.OleDbDataAdapter
        Dim dtSet As DataSet
        Dim SqlQuery As String = "Select * from PlugFilePath"
        dataAdapter = New OleDb.OleDbDataAdapter(SqlQuery, oDatabaseconn)
        Dim cmdbuilder As New OleDb.OleDbCommandBuilder(dataAdapter)
        dtSet = New DataSet
        dataAdapter.Fill(dtSet)
        ' Same single-row rule as in SetFilePath: overwrite the first row, or insert one when
        ' the table is empty.
        If dtSet.Tables(0).Rows.Count > 0 Then
            dtSet.Tables(0).Rows.Item(0)("Filepath") = folderPath
        Else
            Row = dtSet.Tables(0).NewRow()
            Row("Filepath") = folderPath
            dtSet.Tables(0).Rows.Add(Row)
        End If
        dataAdapter.Update(dtSet)
        dataAdapter = Nothing
        dtSet = Nothing
        cmdbuilder = Nothing
    End Sub
End Class
