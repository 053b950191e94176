' Stores and resolves plug model file locations per cavity name in an OLE DB database. The
' constructor opens one connection that every other method reuses, so it must succeed first and
' CloseConn must come last. PlugFilePath holds folder rows with an ID, and ConPlugTable maps each
' cavity name to a folder ID plus a file name stored with a leading backslash. SetFilePath and
' SetFolderPath write the folder row, GetFilePath joins folder and file back together, and
' IsCavityExists gates lookups, updates and deletes by trimmed cavity name.
Imports System.Data.OleDb
Public Class PlugLibrary
    ''' <summary>
    ''' Opened in the constructor and held open for the object's lifetime; closed, disposed and set
    ''' to Nothing by CloseConn.
    ''' </summary>
    Dim oDatabaseconn As OleDbConnection

    Dim oUnit As String
    ''' <summary>
    ''' Raw constructor argument, used unchanged as the whole connection string when the SQL
    ''' connection mode is on.
    ''' </summary>
    Dim dbPath As String
    Public Sub New(ByVal DataBasePath As String, ByVal strUnit As String)
        dbPath = DataBasePath
        Dim sqlDataobj As New SqlDataConnection(dbPath, strUnit, False)
        Try

            ' File mode: build the path to a unit-specific library file and connect with the ACE
            ' OLE DB provider.
            If Common_Data.UseSqlConnection = False Then
                If Not DataBasePath.EndsWith("\") Then DataBasePath = DataBasePath + "\"
                ' Falls back to the .mdb extension when only the inch library exists with that
                ' extension; this changes the shared Common_Data.DBExtension for all later users,
                ' and the check tests the inch file name even for other units.
                If My.Computer.FileSystem.FileExists(DataBasePath + "INCHVESTMDToolsPLUGLibrary" + Common_Data.DBExtension) = False AndAlso
                       My.Computer.FileSystem.FileExists(DataBasePath + "INCHVESTMDToolsPLUGLibrary.mdb") = True Then Common_Data.DBExtension = ".mdb"
                ' Case-insensitive, so any other unit text, such as "mm" or "", selects the MM
                ' library.
                If strUnit.ToLower = "Inch".ToLower Then
                    DataBasePath = DataBasePath & "INCHVESTMDToolsPLUGLibrary" & Common_Data.DBExtension
                Else
                    DataBasePath = DataBasePath & "MMVESTMDToolsPLUGLibrary" & Common_Data.DBExtension
                End If
                oDatabaseconn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;OLE DB Services = -4;Data Source=" & DataBasePath & ";")
            Else
                oDatabaseconn = New OleDbConnection(dbPath)
            End If
            oDatabaseconn.Open()
        Catch ex As Exception
            Throw New System.IO.FileNotFoundException(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Records where the plug model for a cavity lives, given its full file path: the directory
    ''' goes into the folder row and the bare file name into the cavity's row.
    ''' </summary>
    Public Sub SetFilePath(ByVal CavityName As String, ByVal FilePath As String)
        Dim sPath As String
        Dim systmeFile As System.IO.FileInfo
        Dim sqlQuery As String
        Dim adpter As OleDbDataAdapter
        Dim objCmd As OleDbCommandBuilder

        ' Example: C:\Plugs\A.prt gives Name A.prt and DirectoryName C:\Plugs.
        systmeFile = My.Computer.FileSystem.GetFileInfo(FilePath)
        sPath = systmeFile.Name
        Dim folderName As String = systmeFile.DirectoryName
        sqlQuery = "Select * from PlugFilePath"
        adpter = New OleDbDataAdapter(sqlQuery, oDatabaseconn)
        ' The command builder derives the UPDATE and INSERT commands that adpter.Update runs,
        ' which needs the selected table to expose a primary key.
        objCmd = New OleDbCommandBuilder(adpter)
        Dim ds As DataSet
        ds = New DataSet()
        adpter.Fill(ds)
        ' Only the first row is kept current: overwriting it moves every cavity that references
        ' that row's ID to the new folder, while an empty table gets its first row inserted.
        If ds.Tables(0).Rows.Count > 0 Then
            ds.Tables(0).Rows(0)("Filepath") = folderName
        Else
            Dim dr As DataRow
            dr = ds.Tables(0).NewRow()
            dr("Filepath") = folderName
            ds.Tables(0).Rows.Add(dr)
        End If
        adpter.Update(ds)
        adpter = Nothing
        ds = Nothing

        ' Read back by value to get the ID the database assigned; if no row matches exactly,
        ' Rows(0) throws.
        sqlQuery = "Select * from PlugFilePath Where FilePath=?"
        adpter = New OleDbDataAdapter(sqlQuery, oDatabaseconn)
        adpter.SelectCommand.Parameters.AddWithValue("@FilePath", If(folderName, ""))
        ds = New DataSet()
        adpter.Fill(ds)
        Dim intFolderID As Integer
        intFolderID = ds.Tables(0).Rows(0)("ID")
        adpter = Nothing
        ds = Nothing
        'get the unique name from Cavity Name
        If IsCavityExists(cavityName:=CavityName) = True Then
            adpter = New OleDbDataAdapter("Select * from ConPlugTable where CavityNames =?", oDatabaseconn)
            adpter.SelectCommand.Parameters.AddWithValue("@CavityNames", Trim(CavityName))
            ds = New DataSet()
            objCmd = New OleDbCommandBuilder(adpter)
            adpter.Fill(ds, "ConPlugTable")
            Dim dr As DataRow = ds.Tables("ConPlugTable").Rows(0)
            dr("FolderID") = intFolderID
            dr("CavityNames") = Trim(CavityName)
            ' The leading backslash lets GetFilePath join folder and file by plain concatenation,
            ' e.g. C:\Plugs plus \A.prt gives C:\Plugs\A.prt.
            dr("PlugModel") = "\" & systmeFile.Name
            ds.Tables("ConPlugTable").Rows(0).ItemArray = dr.ItemArray
            adpter.Update(ds, "ConPlugTable")
        Else
            ' New cavity: append a row, storing the trimmed name so the trimming lookups in the
            ' other methods find it.
            sqlQuery = "Select * from ConPlugTable"
            adpter = New OleDbDataAdapter(sqlQuery, oDatabaseconn)
            ds = New DataSet()
            objCmd = New OleDbCommandBuilder(adpter)
            adpter.Fill(ds)
            Dim dr As DataRow
            dr = ds.Tables(0).NewRow()
            dr("FolderID") = intFolderID
            dr("CavityNames") = Trim(CavityName)
            dr("PlugModel") = "\" & systmeFile.Name
            ds.Tables(0).Rows.Add(dr)
            adpter.Update(ds)
        End If

        adpter = Nothing
        ds = Nothing
    End Sub
    ''' <summary>
    ''' Same flow as the other overload but with folder and file name already split; Filename should
    ''' be a bare name, because a backslash is prefixed to it.
    ''' </summary>
    Public Sub SetFilePath(ByVal CavityName As String, ByVal DirectoryName As String, ByVal Filename As String)
        Dim sqlQuery As String
        Dim adpter As OleDbDataAdapter
        Dim objCmd As OleDbCommandBuilder

        sqlQuery = "Select * from PlugFilePath"
        adpter = New OleDbDataAdapter(sqlQuery, oDatabaseconn)
        objCmd = New OleDbCommandBuilder(adpter)
        Dim ds As DataSet
        ds = New DataSet()
        adpter.Fill(ds)
        If ds.Tables(0).Rows.Count > 0 Then
            ds.Tables(0).Rows(0)("Filepath") = DirectoryName
        Else
            Dim dr As DataRow
            dr = ds.Tables(0).NewRow()
            dr("Filepath") = DirectoryName
            ds.Tables(0).Rows.Add(dr)
        End If
        adpter.Update(ds)
        adpter = Nothing
        ds = Nothing

        sqlQuery = "Select * from PlugFilePath Where FilePath=?"
        adpter = New OleDbDataAdapter(sqlQuery, oDatabaseconn)
        adpter.SelectCommand.Parameters.AddWithValue("@FilePath", If(DirectoryName, ""))
        ds = New DataSet()
        adpter.Fill(ds)
        Dim intFolderID As Integer
        intFolderID = ds.Tables(0).Rows(0)("ID")
        adpter = Nothing
        ds = Nothing
        'get the unique name from Cavity Name
        If IsCavityExists(cavityName:=CavityName) = True Then
            adpter = New OleDbDataAdapter("Select * from ConPlugTable where CavityNames =?", oDatabaseconn)
            adpter.SelectCommand.Parameters.AddWithValue("@CavityNames", Trim(CavityName))
            ds = New DataSet()
            objCmd = New OleDbCommandBuilder(adpter)
            adpter.Fill(ds, "ConPlugTable")
            Dim dr As DataRow = ds.Tables("ConPlugTable").Rows(0)
            dr("FolderID") = intFolderID
            dr("CavityNames") = Trim(CavityName)
            dr("PlugModel") = "\" & Filename
            ds.Tables("ConPlugTable").Rows(0).ItemArray = dr.ItemArray
            adpter.Update(ds, "ConPlugTable")
        Else
            sqlQuery = "Select * from ConPlugTable"
            adpter = New OleDbDataAdapter(sqlQuery, oDatabaseconn)
            ds = New DataSet()
            objCmd = New OleDbCommandBuilder(adpter)
            adpter.Fill(ds)
            Dim dr As DataRow
            dr = ds.Tables(0).NewRow()
            dr("FolderID") = intFolderID
            dr("CavityNames") = Trim(CavityName)
            dr("PlugModel") = "\" & Filename
            ds.Tables(0).Rows.Add(dr)
            adpter.Update(ds)
        End If

        adpter = Nothing
        ds = Nothing
    End Sub
    ''' <summary>
    ''' Returns the folder path plus the stored file name for the cavity, or an empty string when no
    ''' row matches the trimmed name.
    ''' </summary>
    Public Function GetFilePath(ByVal CavityName As String) As String
        If (IsCavityExists(cavityName:=CavityName)) Then
            Dim sqlQuery As String
            sqlQuery = "Select * from ConPlugTable Where CavityNames=?"
            Dim adpter As OleDbDataAdapter
            Dim ds As DataSet
            adpter = New OleDbDataAdapter(sqlQuery, oDatabaseconn)
            adpter.SelectCommand.Parameters.AddWithValue("@CavityNames", Trim(CavityName))
            ds = New DataSet()
            adpter.Fill(ds)
            Dim intFolderId As Integer
            Dim sFolderModel As String
            intFolderId = ds.Tables(0).Rows(0)("FolderID")
            sFolderModel = ds.Tables(0).Rows(0)("PlugModel")
            ds = Nothing

            ' A FolderID with no matching folder row leaves this result empty, and Rows(0) below
            ' then throws.
            sqlQuery = "Select * from PlugFilePath Where ID=" & intFolderId
            adpter = New OleDbDataAdapter(sqlQuery, oDatabaseconn)
            ds = New DataSet()
            adpter.Fill(ds)
            Return CStr(ds.Tables(0).Rows(0)("FilePath")) & sFolderModel
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Deletes every row for the trimmed name and does nothing when none exists; the folder row in
    ''' PlugFilePath stays in place.
    ''' </summary>
    Public Sub RemoveFilePath(ByVal cavityName As String)
        If (IsCavityExists(cavityName:=cavityName)) Then
            Dim sqlQuery As String = ""
            sqlQuery = "DELETE from ConPlugTable WHERE CavityNames = ?"
            Dim oleCmd As OleDbCommand = New OleDbCommand(sqlQuery, oDatabaseconn)
            oleCmd.Parameters.AddWithValue("@CavityNames", Trim(cavityName))
            oleCmd.ExecuteNonQuery()
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' True when at least one ConPlugTable row matches the trimmed name; the public cavity methods
    ''' call it before running their own query.
    ''' </summary>
    Private Function IsCavityExists(ByVal CavityName As String) As Boolean
        Dim sqlQuery As String
        sqlQuery = "Select * from  ConPlugTable where CavityNames=?"
        Dim adpter As OleDbDataAdapter
        Dim ds As DataSet
        adpter = New OleDbDataAdapter(sqlQuery, oDatabaseconn)
        adpter.SelectCommand.Parameters.AddWithValue("@CavityNames", Trim(CavityName))
        ds = New DataSet()
        Dim bflag As Boolean
        bflag = False

        adpter.Fill(ds)

        If ds.Tables(0).Rows.Count > 0 Then
            bflag = True
        Else
            bflag = False
        End If
        ds = Nothing
        Return bflag
    End Function
    ''' <summary>
    ''' Uses the folder of whichever ConPlugTable row the query returns first, so it returns an
    ''' empty string while no cavity is mapped, even after SetFolderPath.
    ''' </summary>
    Public Function GetFolderPath() As String
        Try
            Dim sqlQuery As String
            sqlQuery = "Select * from ConPlugTable"
            Dim adpter As OleDbDataAdapter
            Dim ds As DataSet
            adpter = New OleDbDataAdapter(sqlQuery, oDatabaseconn)
            ds = New DataSet()
            adpter.Fill(ds)

            Dim intFolderId As Integer = ds.Tables(0).Rows(0)("FolderID")
            ds = Nothing

            sqlQuery = "Select * from PlugFilePath Where ID=" & intFolderId
            adpter = New OleDbDataAdapter(sqlQuery, oDatabaseconn)
            ds = New DataSet()
            adpter.Fill(ds)

            Dim sreturnPath As String = ds.Tables(0).Rows(0)("FilePath").ToString.Trim
            ds = Nothing
            Return sreturnPath
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Writes only the folder row, with the same first-row overwrite-or-insert rule as SetFilePath;
    ''' no cavity row is touched.
    ''' </summary>
    Public Sub SetFolderPath(ByVal folderPath As String)

        Dim sqlQuery As String
        sqlQuery = "Select * from PlugFilePath"
        Dim adpter As OleDbDataAdapter
        adpter = New OleDbDataAdapter(sqlQuery, oDatabaseconn)
        Dim objCmd As OleDbCommandBuilder = New OleDbCommandBuilder(adpter)
        Dim ds As DataSet
        ds = New DataSet()
        adpter.Fill(ds)
        If ds.Tables(0).Rows.Count > 0 Then
            ds.Tables(0).Rows(0)("Filepath") = folderPath
        Else
            Dim dr As DataRow
            dr = ds.Tables(0).NewRow()
            dr("Filepath") = folderPath
            ds.Tables(0).Rows.Add(dr)
        End If
        adpter.Update(ds)
        adpter = Nothing
        ds = Nothing

    End Sub
    ''' <summary>
    ''' Call last: every other method uses the connection, which is Nothing afterwards.
    ''' </summary>
    Public Sub CloseConn()
        Try
            If (oDatabaseconn IsNot Nothing) Then
                ' A connection that is not open is dropped without Dispose, and any error here is
                ' swallowed.
                If (oDatabaseconn.State = ConnectionState.Open) Then
                    oDatabaseconn.Close()
                    oDatabaseconn.Dispose()
                End If
                oDatabaseconn = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
