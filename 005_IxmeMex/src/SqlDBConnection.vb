' Reads the SQL library settings from an XML file in a shared or per-user application-data folder
' and, when those settings select SQL mode, turns them into an OLE DB connection string. That
' string is handed back through the ByRef path argument. SqlSettings finds the folder and reads or
' writes the settings object. SqlDataConnection calls GetSettings in each constructor and sets the
' shared UseSqlConnection flag, which other code reads to choose between SQL and file databases.
' When no settings can be read, the flag keeps its earlier value and the path argument comes back
' unchanged.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports IxmeMex.Common_Data
Imports VelviNex
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports VESTManifold.ModuleVM


''' <summary>
''' The constructors work only through side effects: the shared flag and the rewritten DataBasePath;
''' the fields just keep the pieces of the last string built.
''' </summary>
Public Class SqlDataConnection
    Dim sqldbProvider As String = "SQLOLEDB;"
    Dim SqlInchDB As String = ""
    Dim SqlMMDB As String = ""
    Dim SqlCommonData As String = ""
    Dim DataSource As String = ""
    Dim SqlConnectionString As String = ""
    Dim User As String = ""
    Dim Pass As String = ""
    ''' <summary>
    ''' In SQL mode DataBasePath is overwritten with a connection string; otherwise it is left
    ''' alone. GetToolLibraryPath True selects the common catalog. Otherwise strUnit picks the inch
    ''' catalog when it equals "Inch" in any letter case, so "INCH" chooses InchDatabase, and any
    ''' other unit gets MMDatabase.
    ''' </summary>
    Public Sub New(ByRef DataBasePath As String, ByVal strUnit As String, Optional ByRef GetToolLibraryPath As Boolean = False)
        Dim SqlSetting As New VESTMDToolsSqlSetting

        Dim objSqlsetting As New SqlSettings
        SqlSetting = objSqlsetting.GetSettings
        If Not SqlSetting Is Nothing Then
            ' LibraryMode 0 means file mode; every other value turns SQL mode on.
            If SqlSetting.LibraryMode = 0 Then
                UseSqlConnection = False
            Else
                UseSqlConnection = True
            End If
        End If
        ' The flag may still be True from an earlier call, so the settings object is checked again
        ' before its fields are read.
        If UseSqlConnection AndAlso SqlSetting IsNot Nothing Then
            SqlInchDB = SqlSetting.InchDatabase
            SqlMMDB = SqlSetting.MMDatabase
            SqlCommonData = SqlSetting.CommonDatabase
            DataSource = SqlSetting.DataSource
            User = SqlSetting.UserName
            Pass = SqlSetting.Password
            If Not GetToolLibraryPath Then
                If strUnit.ToLower = "Inch".ToLower Then
                    SqlConnectionString = "Provider=SQLOLEDB;Data Source=" & DataSource & ";Initial Catalog=" & SqlInchDB & ";User id=" & User & ";Password=" & Pass & ";"
                    DataBasePath = SqlConnectionString
                Else
                    SqlConnectionString = "Provider=SQLOLEDB;Data Source=" & DataSource & ";Initial Catalog=" & SqlMMDB & ";User id=" & User & ";Password=" & Pass & ";"
                    DataBasePath = SqlConnectionString
                End If
            Else
                SqlConnectionString = "Provider=SQLOLEDB;Data Source=" & DataSource & ";Initial Catalog=" & SqlCommonData & ";User id=" & User & ";Password=" & Pass & ";"
                DataBasePath = SqlConnectionString
            End If
        End If

    End Sub
    ''' <summary>
    ''' Works like the first constructor, except that with UseDatabasePath True the incoming
    ''' DataBasePath replaces both unit catalog names, so the caller passes a catalog name rather
    ''' than a folder; the common catalog still comes from the settings.
    ''' </summary>
    Public Sub New(ByRef DataBasePath As String, ByVal strUnit As String, ByVal UseDatabasePath As Boolean, Optional ByVal GetToolLibraryPath As Boolean = False)
        Dim SqlSetting As New VESTMDToolsSqlSetting

        Dim objSqlsetting As New SqlSettings
        SqlSetting = objSqlsetting.GetSettings
        If Not SqlSetting Is Nothing Then
            If SqlSetting.LibraryMode = 0 Then
                UseSqlConnection = False
            Else
                UseSqlConnection = True
            End If
        End If
        If UseSqlConnection AndAlso SqlSetting IsNot Nothing Then
            SqlInchDB = SqlSetting.InchDatabase
            SqlMMDB = SqlSetting.MMDatabase
            ' The caller's value is taken here, before DataBasePath is overwritten below.
            If UseDatabasePath Then
                SqlInchDB = DataBasePath
                SqlMMDB = DataBasePath
            End If
            SqlCommonData = SqlSetting.CommonDatabase
            DataSource = SqlSetting.DataSource
            User = SqlSetting.UserName
            Pass = SqlSetting.Password
            If Not GetToolLibraryPath Then
                If strUnit.ToLower = "Inch".ToLower Then
                    SqlConnectionString = "Provider=SQLOLEDB;Data Source=" & DataSource & ";Initial Catalog=" & SqlInchDB & ";User id=" & User & ";Password=" & Pass & ";"
                    DataBasePath = SqlConnectionString
                Else
                    SqlConnectionString = "Provider=SQLOLEDB;Data Source=" & DataSource & ";Initial Catalog=" & SqlMMDB & ";User id=" & User & ";Password=" & Pass & ";"
                    DataBasePath = SqlConnectionString
                End If
            Else
                SqlConnectionString = "Provider=SQLOLEDB;Data Source=" & DataSource & ";Initial Catalog=" & SqlCommonData & ";User id=" & User & ";Password=" & Pass & ";"
                DataBasePath = SqlConnectionString
            End If
        End If

    End Sub


End Class
''' <summary>
''' oMode picks the sub-folder under application data that holds the settings file; it starts as
''' MDToolsSql.
''' </summary>
Public Class SqlSettings
    Private ConfigFilePath As String
    Const MDToolsFolderPath64 As String = "\VEST\MDTools 985"
    Const MDToolsLibraryManagerFolderPath As String = "\VEST\MDTools Library Manager 2023"
    Private oMode As InstallationMode = InstallationMode.MDToolsSql
    ''' <summary>
    ''' Returns Nothing on any failure, such as a missing or empty file or malformed XML, so callers
    ''' must test for Nothing; the inner Try absorbs the error when the reader was never opened.
    ''' </summary>
    Public Function GetSettings() As VESTMDToolsSqlSetting
        Dim ReadFile As StreamReader
        Dim xSettings As VESTMDToolsSqlSetting
        Try
            Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(VESTMDToolsSqlSetting))
            Dim FPath As String

            FPath = GetConfigFilePath()
            ReadFile = New StreamReader(FPath & "\MDToolsSqlDBSettings.xml")
            xSettings = ser.Deserialize(ReadFile)
            ReadFile.Close()

        Catch ex As Exception
            Try
                ReadFile.Close()
            Catch ex2 As Exception
            End Try
            xSettings = Nothing
        End Try
        Return xSettings
    End Function

    ''' <summary>
    ''' Any failure is passed on to the caller, so a settings file that was not written is not
    ''' taken as saved.
    ''' </summary>
    Public Sub SaveSettings(ByVal obj As VESTMDToolsSqlSetting)
        Dim WriteFile As StreamWriter
        Try
            Dim ser As New XmlSerializer(GetType(VESTMDToolsSqlSetting))

            ' GetConfigFilePath may fall back to the per-user folder, and its result is also
            ' stored in ConfigFilePath.
            ConfigFilePath = GetConfigFilePath()
            If My.Computer.FileSystem.DirectoryExists(ConfigFilePath & "\MDToolsSqlDBSettings.xml") = False Then
                My.Computer.FileSystem.CreateDirectory(ConfigFilePath)
            End If
            WriteFile = New StreamWriter(ConfigFilePath & "\MDToolsSqlDBSettings.xml")
            ' IsSaveSetting is True only while serializing, so the written XML carries True and
            ' the caller's object is reset afterwards.
            obj.IsSaveSetting = True
            ser.Serialize(WriteFile, obj)
            obj.IsSaveSetting = False
            WriteFile.Close()
            WriteFile = Nothing
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Tests write access by opening the settings file for append under the common application-data
    ''' folder, which also creates an empty file when none exists; on success that folder is
    ''' returned. On failure it switches to the per-user roaming folder with the same sub-folder,
    ''' creates it if needed, and seeds it with a copy of the common file when no per-user file
    ''' exists. Errors in that fallback are ignored, so the per-user folder is returned even if
    ''' creating or copying failed.
    ''' </summary>
    Public Function GetConfigFilePath() As String
        Dim CommonAppData As String
        CommonAppData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        Dim SubFolder As String = ""
        ' When oMode matches neither value, SubFolder stays empty and the bare application-data
        ' folder is used.
        If oMode = InstallationMode.MDToolsSql Then
            SubFolder = MDToolsFolderPath64
        ElseIf oMode = InstallationMode.MDToolsLibraryManagerSQL Then
            SubFolder = MDToolsLibraryManagerFolderPath
        End If
        Try
            ConfigFilePath = CommonAppData & SubFolder & "\MDToolsSqlDBSettings.xml"
            Dim sWrite As New StreamWriter(ConfigFilePath, True)
            sWrite.Close()
            sWrite.Dispose()
            ConfigFilePath = CommonAppData & SubFolder
        Catch ex As Exception
            Dim AppData As String
            AppData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            ConfigFilePath = AppData & SubFolder
            Try
                If Directory.Exists(AppData & SubFolder) = False Then
                    Directory.CreateDirectory(AppData & SubFolder)
                End If
                If My.Computer.FileSystem.FileExists(AppData & SubFolder & "\MDToolsSqlDBSettings.xml") = False Then
                    My.Computer.FileSystem.CopyFile(CommonAppData & SubFolder & "\MDToolsSqlDBSettings.xml", AppData & "\VEST\MDTools 985\MDToolsSqlDBSettings.xml", True)
                    ConfigFilePath = AppData & SubFolder
                End If
                ConfigFilePath = AppData & SubFolder
            Catch ex2 As Exception

            End Try
        End Try
        Return ConfigFilePath
    End Function
End Class
