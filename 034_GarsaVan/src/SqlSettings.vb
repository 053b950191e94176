Imports System.IO
Imports System.Xml.Serialization
Imports PrideLia

''' <summary>
''' Locates, reads and writes the SQL settings XML file under the machine-wide application data
''' folder. GetConfigFilePath picks a subfolder from the installation mode and stores its result in
''' ConfigFilePath, which SaveSettings reuses. GetSettings and SaveSettings both append the fixed
''' file name to that result, so all three must agree on the name. Read failures are swallowed:
''' GetSettings returns Nothing, so callers must test its result. SaveSettings passes write
''' failures on to its caller as exceptions.
''' </summary>
Public Class SqlSettings
    Dim ConfigFilePath As String
    Const MDToolsFolderPath64 As String = "\VEST\MDTools 965"
    Const MDToolsLibraryManagerFolderPath As String = "\VEST\MDTools Library Manager 2018"
    ''' <summary>
    ''' Chooses which folder constant GetConfigFilePath uses; it starts as MDToolsSql, which selects
    ''' the first constant.
    ''' </summary>
    Dim oMode As InstallationMode = InstallationMode.MDToolsSql
    Public Function GetSettings() As VESTMDToolsSqlSetting
        Dim obj As VESTMDToolsSqlSetting
        Dim ProgDataFolder As String
        Dim myStreamReader As StreamReader
        Try
            Dim serializer As XmlSerializer = New XmlSerializer(GetType(VESTMDToolsSqlSetting))
            ProgDataFolder = GetConfigFilePath()
            ' The fixed file name is appended here to whatever GetConfigFilePath returned.
            myStreamReader = New StreamReader(ProgDataFolder & "\MDToolsSqlDBSettings.xml")
            obj = serializer.Deserialize(myStreamReader)
            myStreamReader.Close()
        Catch ex As Exception
            Try
                myStreamReader.Close()
            Catch ex1 As Exception
            End Try

            obj = Nothing
        End Try
        Return obj
    End Function
    Public Sub SaveSettings(obj As VESTMDToolsSqlSetting)
        Try
            Dim myStreamWriter As StreamWriter
            Dim serializer As XmlSerializer = New XmlSerializer(GetType(VESTMDToolsSqlSetting))
            ConfigFilePath = GetConfigFilePath()
            If Not My.Computer.FileSystem.DirectoryExists(ConfigFilePath & "\MDToolsSqlDBSettings.xml") Then
                My.Computer.FileSystem.CreateDirectory(ConfigFilePath)
            End If
            myStreamWriter = New StreamWriter(ConfigFilePath & "\MDToolsSqlDBSettings.xml")
            ' IsSaveSetting is True only while serializing, so the file records True while the
            ' caller's object is set back to False after a successful write.
            obj.IsSaveSetting = True
            serializer.Serialize(myStreamWriter, obj)
            obj.IsSaveSetting = False
            myStreamWriter.Close()
            serializer = Nothing
            myStreamWriter = Nothing
        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Builds the candidate file path from CommonApplicationData plus the mode's subfolder. When
    ''' the file exists there, ConfigFilePath is cut back to the folder alone. The result is also
    ''' kept in the ConfigFilePath field.
    ''' </summary>
    Public Function GetConfigFilePath() As String
        Dim strCommonDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        Dim strFolderPath As String = ""
        If oMode = InstallationMode.MDToolsSql Then
            strFolderPath = MDToolsFolderPath64
        ElseIf oMode = InstallationMode.MDToolsLibraryManagerSQL Then
            strFolderPath = MDToolsLibraryManagerFolderPath
        End If

        Try
            ConfigFilePath = strCommonDataPath & strFolderPath & "\MDToolsSqlDBSettings.xml"
            If My.Computer.FileSystem.FileExists(ConfigFilePath) Then
                ConfigFilePath = strCommonDataPath & strFolderPath
            End If

        Catch ex As Exception
            ' This per-user ApplicationData branch runs only if building the common path or the
            ' FileExists test throws. Errors inside it are ignored, and ConfigFilePath is the
            ' per-user folder.
            Dim strAppPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            ConfigFilePath = strAppPath & strFolderPath
            Try
                If (Not (IO.Directory.Exists(strAppPath & MDToolsFolderPath64))) Then
                    IO.Directory.CreateDirectory(strAppPath & strFolderPath)
                End If
                If Not My.Computer.FileSystem.FileExists(strAppPath & strFolderPath & "\MDToolsSqlDBSettings.xml") Then
                    My.Computer.FileSystem.CopyFile(strCommonDataPath & strFolderPath & "\MDToolsSqlDBSettings.xml", strAppPath & "\VEST\MDTools 965\MDToolsSqlDBSettings.xml", True)
                    ConfigFilePath = strAppPath & strFolderPath
                End If
            Catch ex1 As Exception

            End Try
        End Try

        Return ConfigFilePath
    End Function
End Class
