' Provides shared configuration and drawing-storage services for an AutoCAD add-in. Machine
' settings live in a PathConfig object. The constructor loads it from Config.xml, and every
' config-backed property setter writes it back at once. Drawing settings are Settings objects read
' from Settings.xml and also embedded in each drawing as Xrecords in the extension dictionary of
' the named objects dictionary, which also hold per-drawing item and hose counters. Every settings
' file path resolves through LocalSettingsPath, which prefers the machine-wide folder and
' otherwise uses a per-user folder seeded with copies or embedded defaults. Path helpers, a
' bit-string text encoding for stored credentials, and unit labels complete the class.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.Geometry
Imports VestLocalization
Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' Exposes the class to COM under the three fixed identifiers below; registered COM clients bind to
''' these values, so changing any of them breaks existing registrations.
''' </summary>
<ComClass(CUtility.ClassId, CUtility.InterfaceId, CUtility.EventsId)> _
Public Class CUtility

    Public Const ClassId As String = "0FB1D618-B2D5-4DEC-A75E-F035DD314097"
    Public Const InterfaceId As String = "D185BC95-908D-45AD-9EEF-ECA9CCA31441"
    Public Const EventsId As String = "6C3439A6-C85D-48CA-BACA-3AD3956D9E9C"

    ''' <summary>
    ''' The values 1 and 2 are what COM callers receive from GetDrawingUnitLength.
    ''' </summary>
    Public Enum EnumDrawingLengthUnit
        kInch = 1
        kMm = 2
    End Enum
    ''' <summary>
    ''' Every construction reads Config.xml, and resolving ConfigFile runs the LocalSettingsPath
    ''' write test and may seed the per-user folder; the shared helpers below create a fresh
    ''' instance per call and pay this cost each time.
    ''' </summary>
    Public Sub New()
        ReadConfig()
    End Sub
    Private mvarApplicationType As String
    Private mvarLockLicenseFileName As String
    Private mvarLockIsStandAlone As String
    Private mvarLockLicenseFilePath As String
    Private mvarLockComputerName As String
    Private mvarLockHyDrawFeatureName As String
    Private mvarLockHyDrawVersion As String
    Private mvarEmailAddressProductActivate As String
    Private mvarHyDrawPaymentPage As String
    ''' <summary>
    ''' In-memory copy of Config.xml; each config-backed setter changes it and then rewrites the
    ''' whole file through SaveConfigFile, so the object and the file stay in step.
    ''' </summary>
    Private PathConfiguration As PathConfig

    ''' <summary>
    ''' Reads the merged settings for the active drawing; only an explicit inch unit yields kInch,
    ''' and every other unit value falls through to kMm.
    ''' </summary>
    Public Function GetDrawingUnitLength() As EnumDrawingLengthUnit
        Dim SetAuth As Settings = ReadDataFromActiveDocument()
        If SetAuth.GetUnitLength() = Settings.UnitLength.kINCH Then
            Return EnumDrawingLengthUnit.kInch
        Else
            Return EnumDrawingLengthUnit.kMm
        End If
    End Function

    Private Const TotalSymbolsAllowedIndemo As Integer = 10
    Private Const TotalComponentsAllowedIndemo As Integer = 5

    Public Function HyDrawEvalVersionSymbolsLimitExceeded(ByVal acDoc) As Boolean
        Dim ReturnFlage As Boolean = False
        If IsRelease = True Then
            Return False
        End If
        Return ReturnFlage
    End Function

    Public ReadOnly Property HyDrawPaymentPage() As String
        Get
            Return "http://www.fabrikam.example/HyDrawA500Buy.asp"
        End Get
    End Property

    Public ReadOnly Property EmailAddressProductActivate() As String
        Get
            Return "Support@fabrikam.example"
        End Get
    End Property

    Public ReadOnly Property LockHyDrawVersion() As String
        Get
            Return "CAD 2018"
        End Get
    End Property

    Public ReadOnly Property LockHyDrawFeatureName() As String
        Get
            Return "HyDrawCAD2018"
        End Get
    End Property

    ''' <summary>
    ''' Config-backed properties share one pattern: the getter reads PathConfiguration, and the
    ''' setter updates it and then rewrites Config.xml, so setting several properties in a row
    ''' rewrites the file once per property.
    ''' </summary>
    Public Property LockComputerName() As String
        Get
            Return PathConfiguration.LockComputerName
        End Get
        Set(ByVal value As String)
            PathConfiguration.LockComputerName = value
            SaveConfigFile()
        End Set
    End Property

    ''' <summary>
    ''' Built on the machine-wide folder rather than LocalSettingsPath, so reading it does not run
    ''' the write test.
    ''' </summary>
    Public ReadOnly Property LockLicenseFilePath() As String
        Get
            Return GlobalSettingsPath + "\LicCode"
        End Get
    End Property
    ''' <summary>
    ''' Like the other settings-file properties, each read re-runs the LocalSettingsPath test, so
    ''' the folder returned can differ between calls if write access to the machine-wide folder
    ''' changes.
    ''' </summary>
    Public ReadOnly Property DispSettingsFile() As String
        Get
            Return LocalSettingsPath + "\DisplaySettings.xml"
        End Get
    End Property
    Public ReadOnly Property SearchSettingsFile() As String
        Get
            Return LocalSettingsPath + "\SearchSettings.xml"
        End Get
    End Property
    ''' <summary>
    ''' Machine-wide folder under the common application data directory; LocalSettingsPath tests
    ''' whether it is writable before handing it out.
    ''' </summary>
    Public ReadOnly Property GlobalSettingsPath() As String
        Get
            Return System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) _
                + "\Fabrikam\HyDraw CAD 2018"
        End Get
    End Property

    ''' <summary>
    ''' Runs PermitOnlyMethod and shows any exception message in a message box instead of letting it
    ''' propagate.
    ''' </summary>
    Public Shared Sub FileIOPermissionAttributeDemo()
        Try
            PermitOnlyMethod()
        Catch e As Exception
            MsgBox(e.Message.ToString)
        End Try
    End Sub

    <System.Security.Permissions.FileIOPermissionAttribute(System.Security.Permissions.SecurityAction.PermitOnly, Read:="C:\")> _
    <System.Security.Permissions.FileIOPermissionAttribute(System.Security.Permissions.SecurityAction.PermitOnly, PathDiscovery:="C:\Documents and Settings\All Users")> _
    <System.Security.Permissions.FileIOPermissionAttribute(System.Security.Permissions.SecurityAction.PermitOnly, Append:="C:\Documents and Settings\All Users\Application Data")> _
    <System.Security.Permissions.FileIOPermissionAttribute(System.Security.Permissions.SecurityAction.PermitOnly, Write:="C:\Documents and Settings\All Users\Application Data\Fabrikam")> _
    <System.Security.Permissions.FileIOPermissionAttribute(System.Security.Permissions.SecurityAction.PermitOnly, All:="C:\Documents and Settings\All Users\Application Data\Fabrikam\HyDraw CAD2018")> _
    Public Shared Sub PermitOnlyMethod()
        ' Message texts come from ResManager by key, followed by a line feed, a tab and the fixed
        ' folder text.
        Dim rm As New ResManager
        MsgBox(rm.GetString("PermitonlyTheWritePermissionFor") & "  " + ControlChars.Lf & ControlChars.Tab & "C:\Documents and Settings\All Users\Application Data\Fabrikam.")
        MsgBox(rm.GetString("PermitonlyTheAllPermissionFor") & "  " + ControlChars.Lf & ControlChars.Tab & "C:\Documents and Settings\All Users\Application Data\Fabrikam.")

        PermitOnlyTestMethod()
    End Sub

    ''' <summary>
    ''' Builds an empty permission set, adds write access to the product folder under common
    ''' application data and demands it, then widens the set with write access to the root of C: and
    ''' demands again; a failure of either demand is reported in a message box.
    ''' </summary>
    Public Shared Sub PermitOnlyTestMethod()
        Try
            Dim PSet As New System.Security.PermissionSet(System.Security.Permissions.PermissionState.None)
            Dim VestFolder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\Fabrikam"
            Try
                ' A failure to add this permission is only reported; the first demand still runs
                ' on whatever the set holds.
                PSet.AddPermission(New System.Security.Permissions.FileIOPermission(System.Security.Permissions.FileIOPermissionAccess.Write, VestFolder))
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            PSet.Demand()
            Console.WriteLine("Demand succeeded.")
            PSet.AddPermission(New System.Security.Permissions.FileIOPermission(System.Security.Permissions.FileIOPermissionAccess.Write, "C:\"))
            PSet.Demand()
        Catch e As Exception
            MsgBox("An exception was thrown because of a write demand: " + e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the folder that holds the editable settings files. The write test opens
    ''' DocSettings.xml in the machine-wide folder for writing, which also empties it; GetDocSetting
    ''' only uses that file as scratch space. On success the machine-wide folder is returned;
    ''' otherwise the per-user folder is created if needed, every known settings file missing there
    ''' is filled in, and that folder is returned.
    ''' </summary>
    Public ReadOnly Property LocalSettingsPath() As String

        Get
            Dim strAppDataFolder As String = GlobalSettingsPath

            Try
                ' The StreamWriter creates or truncates the file; any exception, such as access
                ' being denied, sends control to the fallback branch.
                Dim localcfgfile As StreamWriter = New StreamWriter(strAppDataFolder + "\DocSettings.xml")
                localcfgfile.Close()
                localcfgfile.Dispose()
                Return strAppDataFolder
            Catch ex As Exception
                ' Per-user application data folder; the fallback only fills in missing files, so
                ' files already edited here are never overwritten.
                Dim SetFilePath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "Fabrikam\HyDraw CAD 2018"
                If Not IO.Directory.Exists(SetFilePath) Then
                    IO.Directory.CreateDirectory(SetFilePath)
                End If

                ' CopyFileToLocal reports True when the file already exists locally or was copied
                ' from the machine-wide folder, so the embedded default is written only when
                ' neither copy exists.
                If Not CopyFileToLocal("Config.xml", SetFilePath, strAppDataFolder) Then
                    IO.File.WriteAllText(SetFilePath & "\Config.xml", My.Resources.Config)
                End If

                If Not CopyFileToLocal("HyDrawUnits.xml", SetFilePath, strAppDataFolder) Then
                    IO.File.WriteAllText(SetFilePath & "\HyDrawUnits.xml", My.Resources.HyDrawUnits)
                End If

                If Not CopyFileToLocal("ListsSettings.xml", SetFilePath, strAppDataFolder) Then
                    IO.File.WriteAllText(SetFilePath & "\ListsSettings.xml", My.Resources.ListsSettings)
                End If


                If Not CopyFileToLocal("Settings.xml", SetFilePath, strAppDataFolder) Then
                    IO.File.WriteAllText(SetFilePath & "\Settings.xml", My.Resources.Settings)
                End If


                If Not CopyFileToLocal("ConnectionLineProperty.xml", SetFilePath, strAppDataFolder) Then
                    IO.File.WriteAllText(SetFilePath & "\ConnectionLineProperty.xml", My.Resources.ConnectionLineProperty)
                End If

                If Not CopyFileToLocal("DisplaySettings.xml", SetFilePath, strAppDataFolder) Then
                    IO.File.WriteAllText(SetFilePath & "\DisplaySettings.xml", My.Resources.DisplaySettings)
                End If

                If Not CopyFileToLocal("UnitCategories.xml", SetFilePath, strAppDataFolder) Then
                    IO.File.WriteAllText(SetFilePath & "\UnitCategories.xml", My.Resources.UnitCategories)
                End If

                If Not CopyFileToLocal("UnitConversion.xml", SetFilePath, strAppDataFolder) Then
                    IO.File.WriteAllText(SetFilePath & "\UnitConversion.xml", My.Resources.UnitConversion)
                End If

                If Not CopyFileToLocal("Units.xml", SetFilePath, strAppDataFolder) Then
                    IO.File.WriteAllText(SetFilePath & "\Units.xml", My.Resources.Units)
                End If
                If Not CopyFileToLocal("SearchSettings.xml", SetFilePath, strAppDataFolder) Then
                    IO.File.WriteAllText(SetFilePath & "\SearchSettings.xml", My.Resources.DisplaySettings)
                End If
                ' ProxySettings.dat holds the bit-encoded proxy record that ReadProxySettings
                ' reads and SaveConnectionSettings writes.
                If Not CopyFileToLocal("ProxySettings.dat", SetFilePath, strAppDataFolder) Then
                    IO.File.WriteAllText(SetFilePath & "\ProxySettings.dat", My.Resources.ProxySettings)
                End If
                If Not CopyFileToLocal("OnlineDataAccessSettings.xml", SetFilePath, strAppDataFolder) Then
                    IO.File.WriteAllText(SetFilePath & "\OnlineDataAccessSettings.xml", My.Resources.OnlineDataAccessSettings)
                End If
                Return SetFilePath
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Returns True when LocalPath already holds the file or the copy from CommonPath succeeded.
    ''' Returns False when the common file is also missing (Exit Try jumps past the Try block to the
    ''' final Return False) or when the check or copy throws.
    ''' </summary>
    Private Function CopyFileToLocal(ByVal FileName As String, ByVal LocalPath As String, ByVal CommonPath As String) As Boolean
        Try
            If File.Exists(LocalPath & "\" & FileName) = False Then
                If File.Exists(CommonPath & "\" & FileName) Then
                    File.Copy(CommonPath & "\" & FileName, LocalPath & "\" & FileName)
                    Return True
                Else
                    Exit Try
                End If
            Else
                Return True
            End If

        Catch ex As Exception

        End Try
        Return False
    End Function


    Public Property IsSettingsMigrated() As Boolean
        Get
            Return PathConfiguration.IsSettingsMigrated
        End Get
        Set(ByVal Value As Boolean)
            PathConfiguration.IsSettingsMigrated = Value
            SaveConfigFile()
        End Set
    End Property

    Public ReadOnly Property ListsSettingsFile() As String
        Get
            Return LocalSettingsPath + "\ListsSettings.xml"
        End Get
    End Property
    Public ReadOnly Property PortsLsitSettingsFile() As String
        Get
            Return LocalSettingsPath + "\PortListSettings.xml"
        End Get
    End Property
    Public ReadOnly Property ConfigFile() As String
        Get
            Return LocalSettingsPath + "\Config.xml"
        End Get
    End Property

    Public ReadOnly Property SettingsFile() As String
        Get
            Return LocalSettingsPath + "\Settings.xml"
        End Get
    End Property

    ''' <summary>
    ''' PathConfig stores the port as an Integer, so this String is converted on assignment; a
    ''' non-numeric string throws here, the exception is not caught, and the file is not saved.
    ''' </summary>
    Public Property LockServerPort() As String
        Get
            Return PathConfiguration.LockServerPort
        End Get
        Set(ByVal value As String)
            PathConfiguration.LockServerPort = value
            SaveConfigFile()
        End Set
    End Property
    Public Property LockIsStandAlone() As Boolean
        Get
            ' PathConfig holds an Integer, so it is read as text here: "1" means stand-alone, "0"
            ' means not, and any other value or a conversion error counts as stand-alone, matching
            ' PathConfig's default of 1.
            Dim sLockIsStandAlone As String
            Try
                sLockIsStandAlone = PathConfiguration.LockIsStandAlone
                Select Case Trim(sLockIsStandAlone)
                    Case "1"
                        Return True
                    Case "0"
                        Return False
                    Case Else
                        Return True
                End Select
            Catch ex As Exception
                Return True
            End Try
        End Get
        Set(ByVal value As Boolean)
            Dim sLockIsStandAlone As String
            ' Stored as "1" or "0" so the getter reads back the same Boolean.
            If value = True Then
                sLockIsStandAlone = "1"
            Else
                sLockIsStandAlone = "0"
            End If
            PathConfiguration.LockIsStandAlone = sLockIsStandAlone
            SaveConfigFile()
        End Set
    End Property

    Public Property IsLocalDataPermission() As Boolean
        Get
            Return PathConfiguration.IsLocalDataPermission
        End Get
        Set(ByVal Value As Boolean)
            PathConfiguration.IsLocalDataPermission = Value
            SaveConfigFile()
        End Set
    End Property

    Public Property IsCorporateDataPermission() As Boolean
        Get
            Return PathConfiguration.IsCorporateDataPermission
        End Get
        Set(ByVal Value As Boolean)
            PathConfiguration.IsCorporateDataPermission = Value
            SaveConfigFile()
        End Set

    End Property

    ''' <summary>
    ''' Switching the source copies either the three local paths or the three corporate paths into
    ''' DataLibraryPath, SymbolLibraryPath and SubSystemDataPath. These are copies: later edits to
    ''' LocalDataPath or CorporateDataPath do not reach the active paths until IsLocalData is set
    ''' again.
    ''' </summary>
    Public Property IsLocalData() As Boolean
        Get
            Return PathConfiguration.IsLocalData
        End Get
        Set(ByVal Value As Boolean)
            PathConfiguration.IsLocalData = Value

            If Value Then
                PathConfiguration.DataLibraryPath = PathConfiguration.LocalDataLibraryPath
                PathConfiguration.SymbolLibraryPath = PathConfiguration.LocalSymbolLibraryPath
                PathConfiguration.SubSystemDataPath = PathConfiguration.LocalSubSystemDataPath
            Else
                PathConfiguration.DataLibraryPath = PathConfiguration.CorporateDataLibraryPath
                PathConfiguration.SymbolLibraryPath = PathConfiguration.CorporateSymbolLibraryPath
                PathConfiguration.SubSystemDataPath = PathConfiguration.CorporateSubSystemDataPath
            End If

            ' One save covers the flag and all three copied paths.
            SaveConfigFile()
        End Set

    End Property

    Public ReadOnly Property ProductName() As String
        Get
            Return "HyDraw CAD 2018"
        End Get
    End Property

    Public ReadOnly Property ProductVersion() As String
        Get
            Return "CAD 2018 SP2"
        End Get

    End Property
    Public ReadOnly Property ProductBuildVersion() As String
        Get
            Return "2018.0.2.12"
        End Get
    End Property
    Public ReadOnly Property IsRelease() As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CompanyName() As String
        Get
            Return "Fabrikam, Inc."
        End Get
    End Property

    Public ReadOnly Property CopyRightInfo() As String
        Get
            Return "2018 Fabrikam, Inc."
        End Get
    End Property

    Public ReadOnly Property LibraryName() As String
        Get
            Return "HyDrawData.mdb"
        End Get
    End Property

    Public ReadOnly Property SubsystemDatabaseName() As String
        Get
            Return "MyStacksData.mdb"
        End Get
    End Property
    Public ReadOnly Property UserLibraryData() As String
        Get
            Return "ComponentData.mdb"
        End Get
    End Property
    Public ReadOnly Property PI() As String
        Get
            Return Math.PI
        End Get
    End Property
    Public Property UseMDToolsData() As Boolean
        Get
            Return PathConfiguration.UseMDToolsData
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.UseMDToolsData = value
            SaveConfigFile()
        End Set
    End Property
    Public Property QMUserName() As String
        Get
            Return PathConfiguration.QMUserName
        End Get
        Set(ByVal value As String)
            PathConfiguration.QMUserName = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' The stored value is the bit string produced by SavePassword; the getter decodes it with
    ''' ReadPassword, which yields Nothing when the stored text cannot be decoded.
    ''' </summary>
    Public Property QMPassword() As String
        Get
            Return ReadPassword(PathConfiguration.QMPassword)
        End Get
        Set(ByVal value As String)
            Dim SPws As String
            ' For example, "ab" is wrapped as "*ab*" and saved as 32 binary digits, eight per
            ' character.
            SPws = SavePassword(value)
            PathConfiguration.QMPassword = SPws
            SaveConfigFile()

        End Set
    End Property
    Public Property MDToolLibraryPath() As String
        Get
            Return PathConfiguration.MDToolsLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.MDToolsLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property DataPath() As String
        Get
            Return PathConfiguration.DataLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.DataLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property SymbolLibraryPath() As String
        Get
            Return PathConfiguration.SymbolLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.SymbolLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property SubSystemDataPath() As String
        Get
            Return PathConfiguration.SubSystemDataPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.SubSystemDataPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property LocalDataPath() As String
        Get
            Return PathConfiguration.LocalDataLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalDataLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property PortSymbol() As String
        Get
            Return PathConfiguration.PortSymbol
        End Get
        Set(ByVal Value As String)
            PathConfiguration.PortSymbol = Value
            SaveConfigFile()
        End Set
    End Property
    Public Property LocalSymbolLibraryPath() As String
        Get
            Return PathConfiguration.LocalSymbolLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalSymbolLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property LocalSubSystemDataPath() As String
        Get
            Return PathConfiguration.LocalSubSystemDataPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalSubSystemDataPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property CorporateDataPath() As String
        Get
            Return PathConfiguration.CorporateDataLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateDataLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property CorporateSymbolLibraryPath() As String
        Get
            Return PathConfiguration.CorporateSymbolLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateSymbolLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property CorporateSubSystemDataPath() As String
        Get
            Return PathConfiguration.CorporateSubSystemDataPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateSubSystemDataPath = value
            SaveConfigFile()
        End Set
    End Property

    Public Property ProductSerialNo() As String
        Get
            Return PathConfiguration.ProductSerialNumber
        End Get
        Set(ByVal Value As String)
            PathConfiguration.ProductSerialNumber = Value
            SaveConfigFile()
        End Set
    End Property


    Public Property ERPPath() As String
        Get
            Return PathConfiguration.ERPPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.ERPPath = value
            SaveConfigFile()
        End Set
    End Property

    Public Property ERPOnlinePath() As String
        Get
            Return PathConfiguration.ERPOnlinePath
        End Get
        Set(ByVal value As String)
            PathConfiguration.ERPOnlinePath = value
            SaveConfigFile()
        End Set
    End Property

    Public Property ERPIsOnline() As Boolean
        Get
            Return PathConfiguration.ERPIsOnline
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.ERPIsOnline = value
            SaveConfigFile()
        End Set
    End Property

    Public Property ERPColumnName() As String
        Get
            Return PathConfiguration.ERPColumnName
        End Get
        Set(ByVal value As String)
            PathConfiguration.ERPColumnName = value
            SaveConfigFile()
        End Set
    End Property
    Public Property ERPSearchUsingModelCode() As Boolean
        Get
            Return PathConfiguration.ERPSearchUsingModelCode
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.ERPSearchUsingModelCode = value
            SaveConfigFile()
        End Set
    End Property

    ''' <summary>
    ''' Checks the active library paths in a fixed order: all three must be non-blank, all three
    ''' folders must exist, and the data folder must contain the library database. The first failed
    ''' test returns False, so blank paths never reach the disk checks.
    ''' </summary>
    Public Function IsValidLibraryPaths() As Boolean
        If DataPath.Trim = String.Empty Then
            Return False
        End If
        If SymbolLibraryPath.Trim = String.Empty Then
            Return False
        End If
        If SubSystemDataPath.Trim = String.Empty Then
            Return False
        End If
        If Not Directory.Exists(DataPath) Then
            Return False
        End If
        If Not Directory.Exists(SymbolLibraryPath) Then
            Return False
        End If
        If Not Directory.Exists(SubSystemDataPath) Then
            Return False
        End If
        ' Same file name that LibraryName returns; the two must change together.
        If Not File.Exists(DataPath & "\" & "HyDrawData.mdb") Then
            Return False
        End If
        Return True

    End Function

    Public Function IsFileExist(ByVal FilePath As String) As Boolean

        Return File.Exists(FilePath)

    End Function

    Public Function IsFolderExist(ByVal folderPath As String) As Boolean
        Return Directory.Exists(folderPath)
    End Function

    ''' <summary>
    ''' Strips trailing backslashes one at a time by recursion, so "C:\Lib\\" becomes "C:\Lib"; a
    ''' path that does not end in a backslash comes back unchanged.
    ''' </summary>
    Public Function UnqualifyPath(ByVal strPath As String) As String
        If Microsoft.VisualBasic.Right(strPath, 1) = "\" Then
            Dim strTmp As String
            strTmp = Microsoft.VisualBasic.Left(strPath, Len(strPath) - 1)
            UnqualifyPath = UnqualifyPath(strTmp)
        Else
            UnqualifyPath = strPath
        End If
    End Function

    ''' <summary>
    ''' Prepares text as a SQL string literal: each single quote is doubled and the result is
    ''' enclosed in single quotes, so it's becomes 'it''s'.
    ''' </summary>
    Public Function AddQuotes(ByVal strVal As String) As String
        AddQuotes = "'" + Replace(strVal, "'", "''") + "'"
    End Function

    ''' <summary>
    ''' Returns the text after the last backslash: "C:\Lib\pump.dwg" gives "pump.dwg". A string
    ''' without backslashes comes back whole, and a path ending in a backslash gives an empty
    ''' string, as does blank input.
    ''' </summary>
    Public Function GetFileName(ByVal FilePath As String) As String
        Dim FolderPath As String = String.Empty
        If Trim(FilePath) = String.Empty Then
            Return String.Empty
        End If
        Dim Path() = Split(FilePath, "\")
        GetFileName = Path(UBound(Path))


    End Function

    ''' <summary>
    ''' Cuts the length of the extension found by GetFileExt off the end: "pump.v2.dwg" has the
    ''' extension ".dwg" and yields "pump.v2"; a name without a dot is returned unchanged.
    ''' </summary>
    Public Function GetFileNameWithOutExt(ByVal FileName As String) As String
        If Trim(FileName) = String.Empty Then
            Return String.Empty
        End If
        Dim Ext As String = GetFileExt(FileName)
        GetFileNameWithOutExt = Microsoft.VisualBasic.Left(FileName, Len(FileName) - Len(Ext))

    End Function

    ''' <summary>
    ''' Returns the folder part of a path with a trailing backslash, keeping every segment but the
    ''' last. File names beginning with Custom_ are placed in a Custom folder that sits between the
    ''' parent folder and its own parent.
    ''' </summary>
    Public Function GetFolderPath(ByVal FilePath As String) As String
        If Trim(FilePath) = String.Empty Then
            Return String.Empty
        End If
        Dim FolderPath As String
        Dim iLoop As Short

        Dim Path() = Split(FilePath, "\")
        FolderPath = ""
        For iLoop = 0 To UBound(Path) - 1
            FolderPath = FolderPath + Path(iLoop) & "\"
        Next
        ' For "C:\Lib\Valves\Custom_A.dwg" the parent "Valves\" is removed from "C:\Lib\Valves\"
        ' and the result is "C:\Lib\Custom\Valves\". When the segment two levels up is already
        ' named Custom in any letter case, the plain folder is returned. This branch reads the
        ' segment at Length - 3, so such paths need at least three segments.
        If Path(Path.Length - 1).StartsWith("Custom_") Then
            If Path(Path.Length - 3).ToUpper = "CUSTOM" Then
                Return FolderPath
            End If
            FolderPath = FolderPath.Replace(Path(Path.Length - 2) & "\", "")
            Return FolderPath & "Custom\" & Path(Path.Length - 2) & "\"
        Else
            Return FolderPath
        End If

    End Function

    ''' <summary>
    ''' Takes the text after the last dot and prefixes a dot: "a.b.dwg" gives ".dwg" and "readme"
    ''' gives an empty string. Dots in folder names count as well, so pass a file name rather than a
    ''' full path.
    ''' </summary>
    Public Function GetFileExt(ByVal FileName As String) As String
        If Trim(FileName) = String.Empty Then
            Return String.Empty
        End If
        Dim FileNameParts() = Split(FileName, ".")
        If UBound(FileNameParts) > 0 Then
            Return "." & FileNameParts(UBound(FileNameParts))
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' DBNull, as returned for empty database fields, becomes an empty string; any other value goes
    ''' through the implicit conversion to String.
    ''' </summary>
    Public Function isNullThenBlank(ByVal strVal As Object) As String
        If IsDBNull(strVal) Then
            isNullThenBlank = ""
        Else
            isNullThenBlank = strVal
        End If

    End Function

    ''' <summary>
    ''' Formats with the en-US number format, so the decimal separator is always a period: 2.5 gives
    ''' "2.5" even where the current culture uses a comma.
    ''' </summary>
    Public Function ConvertToEnUSLocale(ByVal strVal As Double) As String

        Dim enUSinfo As System.Globalization.CultureInfo = _
                System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
        Return strVal.ToString(enUSinfo.NumberFormat)

    End Function

    Public Function ConvertToCurrentLocale(ByVal strVal As String) As Double
        Dim CurInfo As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
        ' Val reads only a leading number and always treats a period as the decimal point,
        ' whatever the culture; "2.5mm" gives 2.5, and text with no leading number gives 0.
        Dim dVal As Double = Val(strVal)
        Return dVal.ToString(CurInfo.NumberFormat)
    End Function

    ''' <summary>
    ''' If ReadData throws for the active drawing, the message is shown and the file-only settings
    ''' are returned by calling ReadData without a document. MdiActiveDocument is Nothing when no
    ''' drawing is open, and ReadData takes that as file-only too.
    ''' </summary>
    Public Function ReadDataFromActiveDocument() As Settings
        Dim Doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim SetAuth As Settings = Nothing
        Try
            SetAuth = ReadData(Doc)
        Catch ex As Exception
            MsgBox(ex.Message)
            SetAuth = ReadData(Nothing)
        End Try

        Return SetAuth
    End Function

    ''' <summary>
    ''' Merges settings from two sources. Settings.xml supplies machine-level values; if it cannot
    ''' be read or parsed, a new Settings supplies defaults. The drawing's embedded copy, if there
    ''' is one, supplies everything else. A drawing without an embedded copy gets the file written
    ''' into it and its solenoid text layers set, so the next read finds both.
    ''' </summary>
    Public Shared Function ReadData(ByVal Doc As Document) As Settings
        Dim DocSetting As Settings = Nothing
        Dim XMLSetting As Settings = Nothing
        ' A fresh CUtility reads Config.xml, so PortSymbol below reflects the most recently saved
        ' configuration.
        Dim ObjectUtility As New CUtility
        Dim Serializer As XmlSerializer = New XmlSerializer(GetType(Settings))
        Dim SettingsFile As String = ObjectUtility.SettingsFile

        Dim SR As StreamReader = Nothing
        Try
            SR = New StreamReader((SettingsFile))
            XMLSetting = CType(Serializer.Deserialize(SR), Settings)
            SR.Close()
            SR = Nothing
            Serializer = Nothing
        Catch
            If SR IsNot Nothing Then SR.Close()
            XMLSetting = New Settings
        End Try

        ' ShowDesignNote is forced on and PortSymbol always comes from Config.xml, whatever
        ' Settings.xml stored.
        XMLSetting.ShowDesignNote = True
        XMLSetting.PortSymbol = ObjectUtility.PortSymbol

        ' Without a document, the file settings are the whole answer.
        If (Doc Is Nothing) Then
            Try
                Dim sTmp = XMLSetting.TitleBlockPath
            Catch ex As Exception
            End Try
            Return XMLSetting
        End If

        Try
            ' GetDocSetting returns Nothing when the drawing holds no settings record or it does
            ' not parse, and exceptions are swallowed, so each of these cases takes the seeding
            ' branch below.
            DocSetting = GetDocSetting(Doc)
        Catch
        End Try


        If DocSetting Is Nothing Then
            Try
                ' SaveDocSetting copies the bytes of Settings.xml; the object passed in is not
                ' serialized, so the overrides set above are stored only if the file already held
                ' them. If Settings.xml is missing, opening it throws, the exception is swallowed
                ' here, and the layer update is skipped too.
                SaveDocSetting(XMLSetting, Doc)
                SetSolenoidLayerVisibility(XMLSetting, Doc)
            Catch ex As Exception
            End Try
            Return XMLSetting
        Else
            ' These fields are taken from the file even when the drawing has its own copy, so they
            ' follow the machine settings; every other field keeps the value stored in the
            ' drawing.
            DocSetting.PropertyManagerLoadAtStartup = XMLSetting.PropertyManagerLoadAtStartup
            DocSetting.ExplorerLoadAtStartup = XMLSetting.ExplorerLoadAtStartup
            DocSetting.IsManualConnection = XMLSetting.IsManualConnection
            DocSetting.GaugePortType = XMLSetting.GaugePortType
            DocSetting.GaugePortSize = XMLSetting.GaugePortSize
            DocSetting.GaugePortPrefix = XMLSetting.GaugePortPrefix
            DocSetting.GaugeOpenPortShapeName = XMLSetting.GaugeOpenPortShapeName
            DocSetting.GaugeClosePortShapeName = XMLSetting.GaugeClosePortShapeName
            DocSetting.PortDistanceIN = XMLSetting.PortDistanceIN
            DocSetting.ConnectionDistanceIN = XMLSetting.ConnectionDistanceIN
            DocSetting.PortDistanceMM = XMLSetting.PortDistanceMM
            DocSetting.ConnectionDistanceMM = XMLSetting.ConnectionDistanceMM
            DocSetting.TitleBlockName = XMLSetting.TitleBlockName
            DocSetting.TitleBlockPath = XMLSetting.TitleBlockPath
            DocSetting.TitleBoderName = XMLSetting.TitleBoderName
            DocSetting.TitleInchSize = XMLSetting.TitleInchSize
            DocSetting.TitleMMSize = XMLSetting.TitleMMSize
            DocSetting.OrificeDiscShapeName = XMLSetting.OrificeDiscShapeName
            DocSetting.OrificePortDiscShapeName = XMLSetting.OrificePortDiscShapeName

            Try
                DocSetting.PortSymbol = ObjectUtility.PortSymbol
            Catch ex As Exception

            End Try
            Return DocSetting
        End If
    End Function

    ''' <summary>
    ''' Writes Settings.xml, saves PortSymbol into Config.xml through a fresh CUtility, and, when a
    ''' document is given, embeds the file into the drawing. The file has to be written first
    ''' because SaveDocSetting reads its bytes rather than obj.
    ''' </summary>
    Public Shared Sub SaveData(ByVal obj As Settings, ByVal Doc As Document)
        Dim ObjectUtility As New CUtility
        Dim Serializer As XmlSerializer = New XmlSerializer(GetType(Settings))
        Dim SettingsFile As String = ObjectUtility.SettingsFile
        ' Overwrites the file; an exception here propagates to the caller before Config.xml or the
        ' drawing is touched.
        Dim SR As StreamWriter = New StreamWriter(SettingsFile)
        Serializer.Serialize(SR, obj)
        SR.Close()
        Serializer = Nothing
        SR = Nothing
        ObjectUtility.PortSymbol = obj.PortSymbol
        If (Not Doc Is Nothing) Then
            SaveDocSetting(obj, Doc)
        End If
    End Sub

    ''' <summary>
    ''' Reads Config.xml into a local PathConfig that shadows the class field, so the result
    ''' reflects the file on disk rather than this instance's state. The local permission flag
    ''' decides when IsLocalData is set, the corporate flag otherwise, and an unreadable file yields
    ''' False. When LoadSetting is False, a refusal is also shown to the user; when True, it stays
    ''' silent.
    ''' </summary>
    Public Function CheckDataWritePermission(Optional ByVal LoadSetting As Boolean = False) As Boolean
        Dim ret As Boolean = False
        Try
            Dim PathConfiguration As New PathConfig
            Dim Serializer As XmlSerializer = New XmlSerializer(GetType(PathConfig))
            Dim SR As StreamReader
            Try
                SR = New StreamReader((ConfigFile))
                PathConfiguration = CType(Serializer.Deserialize(SR), PathConfig)
                SR.Close()
                If PathConfiguration.IsLocalData = True Then
                    ret = PathConfiguration.IsLocalDataPermission
                Else
                    ret = PathConfiguration.IsCorporateDataPermission
                End If
            Catch ex As Exception
            End Try
            Serializer = Nothing
            SR = Nothing
        Catch ex As Exception
        End Try


        If ret = False Then
            If LoadSetting = False Then
                Dim rm As New ResManager
                MsgBox(rm.GetString("YouDoNotHavePermissionToModifyTheLibrary") & Environment.NewLine & _
                       rm.GetString("SelectEnableLibraryModificationInTheHydrawOptionsAndTryAgain"), _
                       MsgBoxStyle.Exclamation, "HyDraw CAD")

                rm = Nothing
            End If
            Return False

        End If

        Return True

    End Function
    ''' <summary>
    ''' NAMUR naming turns the EU text layer off and the US one on; every other style does the
    ''' reverse. Each call creates either layer if the drawing lacks it.
    ''' </summary>
    Private Shared Sub SetSolenoidLayerVisibility(ByVal AppSetting As Settings, ByVal Doc As Document)
        If AppSetting.SolinoidNamingStyle = Settings.EnumSolinoidNamingStyle.kNAMUR Then
            ChangeSolinoidLayer("ISO_TEX_DES_EU", False, Doc)
            ChangeSolinoidLayer("ISO_TEX_DES_US", True, Doc)
        Else
            ChangeSolinoidLayer("ISO_TEX_DES_EU", True, Doc)
            ChangeSolinoidLayer("ISO_TEX_DES_US", False, Doc)
        End If
    End Sub
    ''' <summary>
    ''' Locks the document and works in an open-close transaction. An existing layer with the exact
    ''' name only has IsOff set. A missing one is created yellow with a 0.25 mm lineweight and the
    ''' requested visibility. Any exception aborts the transaction, leaving the layer table
    ''' unchanged.
    ''' </summary>
    Private Shared Sub ChangeSolinoidLayer(ByVal LayerName As String, ByVal IsVisible As Boolean, ByVal Doc As Document)
        Using Doc.LockDocument()
            Dim trans As OpenCloseTransaction = Doc.Database.TransactionManager.StartOpenCloseTransaction
            Try
                Dim lyrFound As Boolean = False
                Dim lt As LayerTable = trans.GetObject(Doc.Database.LayerTableId, OpenMode.ForRead)
                Dim ltr As LayerTableRecord
                For Each objId As ObjectId In lt
                    ltr = trans.GetObject(objId, OpenMode.ForRead)
                    If ltr.Name = LayerName Then
                        lyrFound = True
                        ' The record was opened for read, so UpgradeOpen is needed before IsOff
                        ' can change; DowngradeOpen returns it to read mode before the loop exits.
                        ltr.UpgradeOpen()
                        ltr.IsOff = Not IsVisible
                        ltr.DowngradeOpen()
                        Exit For
                    End If
                Next
                If lyrFound = False Then
                    lt.UpgradeOpen()
                    ltr = New LayerTableRecord
                    ltr.Name = LayerName
                    ltr.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Yellow)
                    ltr.LineWeight = LineWeight.LineWeight025
                    ltr.IsOff = Not IsVisible
                    lt.Add(ltr)
                    ' Registers the new record with the transaction, so it is handled at commit
                    ' along with the objects the transaction opened.
                    trans.AddNewlyCreatedDBObject(ltr, True)
                    lt.DowngradeOpen()
                End If

                trans.Commit()

            Catch ex As Exception
                trans.Abort()
            Finally
                trans.Dispose()
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Encodes text as a string of binary digits. The value is wrapped in asterisks, and each
    ''' character's Asc code is expanded by LongToBinary into 64 spaced digits. Only the last eight,
    ''' the low byte, are kept. For "A", code 65, the kept digits are 01000001, so "*A*" becomes 24
    ''' digits.
    ''' </summary>
    Private Function SavePassword(ByVal pws As String) As String
        Dim lngLoopCounter As Integer
        Dim myNewStr As String
        Dim myString As String
        myString = "*" & pws & "*"
        Dim EncodedStr As String = Nothing

        Try
            For lngLoopCounter = 0 To myString.Length - 1
                myNewStr = LongToBinary(Microsoft.VisualBasic.Asc(myString.Substring(lngLoopCounter, 1)))
                ' LongToBinary's output ends in an unbroken 8-digit group, so these eight
                ' characters are exactly the low byte; higher bits of codes above 255 are dropped.
                EncodedStr = EncodedStr & myNewStr.Substring(myNewStr.Length - 8)
            Next
            ' An exception before this point leaves the return value as Nothing.
            SavePassword = EncodedStr
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Reverses SavePassword: ConvertBinaryToHex turns each group of eight digits back into a
    ''' character, and the text between the first and second asterisk is returned. An asterisk
    ''' inside the password therefore cuts it short, and an empty or malformed value returns
    ''' Nothing.
    ''' </summary>
    Private Function ReadPassword(ByVal pws As String) As String
        Try
            Dim Str As String = ConvertBinaryToHex(pws).Split("*")(1)
            Return Str
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Reads ProxySettings.dat, laid out as the authentication flag, the proxy flag and an encoded
    ''' block, separated by semicolons; the block decodes to host;port;user;password*. A flag of 0
    ''' means False, and any other number means True. Returns False on any failure, such as a
    ''' missing file or too few fields; ByRef outputs set before the failure keep their new values.
    ''' </summary>
    Public Function ReadProxySettings(ByRef host As String, ByRef port As String, ByRef username As String, ByRef password As String, ByRef IsProxyConnection As Boolean, ByRef IsAuthRequired As Boolean) As Boolean
        Dim ProxyPath As String = LocalSettingsPath & "\ProxySettings.dat"


        Try
            Dim Reader As New StreamReader(ProxyPath)
            Dim str As String = Reader.ReadToEnd
            Reader.Close()
            Dim Array() As String = str.Split(";")
            ' The text field is compared with the number 0, so VB converts it to a number; a
            ' non-numeric field throws and the read ends with False.
            If Array(0) = 0 Then
                IsAuthRequired = False
            Else
                IsAuthRequired = True
            End If
            If Array(1) = 0 Then
                IsProxyConnection = False
            Else
                IsProxyConnection = True
            End If

            ' ConvertBinaryToHex trims the trailing line breaks that SaveConnectionSettings
            ' writes. Splitting into at most four parts keeps any semicolons inside the password
            ' in the last part.
            Array = ConvertBinaryToHex(Array(2)).Split(New Char() {";"c}, 4)
            host = Array(0)
            port = Array(1)
            username = Array(2)
            ' The password runs up to the last asterisk, which SaveConnectionSettings appends as
            ' an end marker; a decoded tail "p*q*" gives "p*q".
            password = Array(3).Substring(0, Array(3).LastIndexOf("*"c))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes ProxySettings.dat in the layout ReadProxySettings expects: "1;" or "0;" for each
    ''' flag, then host;port;user;password* encoded as eight binary digits per character, under the
    ''' same low-byte rule as SavePassword. Declared without a return type, it returns True or False
    ''' as Object: False only when the file cannot be written, since the encoding step runs outside
    ''' the Try.
    ''' </summary>
    Public Function SaveConnectionSettings(ByVal IsAuTh As Boolean, ByVal IsProxy As Boolean, ByVal Host As String, ByVal Port As String, ByVal UserName As String, ByVal Password As String)
        Dim ProxyPath As String = LocalSettingsPath & "\ProxySettings.dat"
        Dim str As String = String.Empty
        ' Save Data
        If IsAuTh Then
            str = str & 1 & ";"
        Else
            str = str & 0 & ";"
        End If
        If IsProxy Then
            str = str & 1 & ";"
        Else
            str = str & 0 & ";"
        End If
        ' The trailing asterisk marks the end of the password, so ReadProxySettings can cut the
        ' password at its last asterisk.
        Dim HpwStr As String = Host & ";" & Port & ";" & UserName & ";" & Password & "*"
        Dim myNewStr As String
        Dim lngLoopCounter As Integer
        Dim myString As String
        myString = HpwStr

        For lngLoopCounter = 0 To myString.Length - 1
            myNewStr = LongToBinary(Microsoft.VisualBasic.Asc(myString.Substring(lngLoopCounter, 1)))
            str = str & myNewStr.Substring(myNewStr.Length - 8)
        Next

        Try
            Using MyStream As New StreamWriter(ProxyPath, False)
                ' WriteLine plus vbCrLf ends the file with two line breaks; ConvertBinaryToHex
                ' trims them when reading.
                MyStream.WriteLine(str & vbCrLf)
                MyStream.Close()
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return True

    End Function
    ''' <summary>
    ''' Converts string with binary data into string with corresponding hex codes.
    ''' </summary>
    ''' <param name="str">Stirng containing binary values.</param>
    ''' <returns>String containing  Hex values.</returns>
    ''' <remarks></remarks>
    Private Function ConvertBinaryToHex(ByVal Str As String) As String

        ' Each full group of eight binary digits becomes a number through BinaryToLong and then a
        ' character through Chr, the counterpart of the Asc used when encoding; "0100000101000010"
        ' gives "AB".
        Dim HexStr As String = String.Empty
        Str = Str.Trim()
        Try
            For i As Integer = 0 To Str.Length - 1 Step 8
                ' A trailing group shorter than eight digits is ignored.
                If Str.Length - i >= 8 Then
                    Dim s As String = ""
                    s = Str.Substring(i, 8)
                    Dim v As Long = BinaryToLong(s)
                    HexStr = HexStr & Chr(v)
                End If
            Next
        Catch ex As Exception
            ' If an exception occurs, the characters decoded so far are returned.
            Return HexStr
        End Try
        Return HexStr
    End Function
    ''' <summary>
    ''' Produces the 64-bit two's-complement binary form of a value. ToString("X") gives the hex
    ''' digits, which are padded on the left to 16 and expanded to four bits each. With
    ''' separate_bytes, the 64 digits are split into eight groups of eight joined by single spaces,
    ''' 71 characters in all; 65 gives seven groups of zeros, then 01000001.
    ''' </summary>
    Private Function LongToBinary(ByVal long_value As Long, Optional ByVal separate_bytes As Boolean = True) As String
        ' Get the value in hexadecimal.
        Dim hex_value As String = long_value.ToString("X")

        ' In case the BinaryToLong function returns a negative value.
        hex_value = hex_value.PadLeft(16, "0"c)

        ' Convert each hex digit into its four-bit binary equivalent.
        Dim result As String = ""
        For i As Integer = 0 To 15
            ' Get the integer value of this digit.
            Dim digit_value As Integer = _
                Integer.Parse(hex_value.Substring(i, 1), Globalization.NumberStyles.HexNumber)

            ' Convert into binary.
            Dim bit As Integer = 8
            ' The mask starts at 8 and halves each step, so bits come out most significant first:
            ' the digit 5 gives 0101.
            Dim bit_string As String = ""
            For bit_num As Integer = 0 To 3
                If (digit_value And bit) <> 0 Then
                    bit_string &= "1"
                Else
                    bit_string &= "0"
                End If
                bit = bit \ 2
            Next bit_num

            ' Add this to the result.
            result &= bit_string
        Next i

        ' Separate the bytes if desired.
        If separate_bytes Then
            Dim sepStr As String = ""
            For i As Integer = 0 To result.Length - 8 Step 8
                sepStr = sepStr & result.Substring(i, 8) + " "
            Next
            ' Drops the space appended after the last group.
            result = sepStr.Substring(0, sepStr.Length - 1)
        End If

        ' Return the result.
        Return result
    End Function
    ''' <summary>
    ''' Accepts an optional &amp;B prefix and embedded spaces, pads on the left to 64 digits, then
    ''' rebuilds 16 hex digits four bits at a time and parses them. Any character other than 1
    ''' counts as 0. "01000001" gives hex 0000000000000041, which is 65; a 64-digit value starting
    ''' with 1 parses as a negative number.
    ''' </summary>
    Private Function BinaryToLong(ByVal binary_value As String) As Long
        ' Remove any spaces and leading And trailing text.
        binary_value = binary_value.Trim().ToUpper()
        If binary_value.StartsWith("&B") Then _
            binary_value = binary_value.Substring(2)
        binary_value = binary_value.Replace(" ", "")

        ' Pad to 64 digits.
        binary_value = binary_value.PadLeft(64, "0"c)

        ' Convert into digits.
        Dim result As String = ""
        For hex_digit As Integer = 0 To 15
            ' Convert the next four binary digits into a hex digit.
            Dim bit_value As Integer = 1
            Dim digit_value As Integer = 0
            ' Within each group, position 3 weighs 1 and position 0 weighs 8, matching the
            ' most-significant-first order that LongToBinary writes.
            For i As Integer = 3 To 0 Step -1
                If binary_value.Substring(hex_digit * 4 + i, 1).Equals("1") Then _
                    digit_value += bit_value
                bit_value = bit_value * 2
            Next i
            ' Convert the total into hex.
            result &= digit_value.ToString("X")
        Next hex_digit

        ' Convert the hex result into a long.
        Return Long.Parse(result, Globalization.NumberStyles.HexNumber)

    End Function

    ''' <summary>
    ''' Returns the Settings embedded in the drawing. It returns Nothing when none are stored, when
    ''' they fail to deserialize, or on any other error. The XML text is written to DocSettings.xml
    ''' in the settings folder and deserialized from there, so that folder must be writable.
    ''' LocalSettingsPath is evaluated first, so its write test on the same file runs before the
    ''' text is written.
    ''' </summary>
    Private Shared Function GetDocSetting(ByVal Doc As Document) As Settings
        Try
            Dim DocSettingStr As String = String.Empty
            Dim DocSetting As Settings = Nothing
            Dim CUtil As New CUtility
            Dim TempSettingFilePath As String = CUtil.LocalSettingsPath & "\" & "DocSettings.xml"
            DocSettingStr = ReadSettings(Doc, "HyDrawSettings")

            ' Empty means no record or an unreadable one; no file is written in that case.
            If (DocSettingStr.Trim() = String.Empty) Then
                Return DocSetting
            End If
            ' The writer replaces the scratch file's contents and is closed before the reader
            ' opens it, so the two never hold the file at once.
            Dim writer As New StreamWriter(TempSettingFilePath)
            writer.Write(DocSettingStr)
            writer.Close()

            Dim Reader As New StreamReader(TempSettingFilePath)
            Dim Serailzer As New XmlSerializer(GetType(Settings))
            Try
                ' A parse failure leaves DocSetting as Nothing, which ReadData treats like a
                ' drawing without settings and re-seeds it.
                DocSetting = CType(Serailzer.Deserialize(Reader), Settings)
            Catch ex As Exception
            End Try


            Reader.Close()
            Serailzer = Nothing
            Reader = Nothing

            Return DocSetting
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Records live in the extension dictionary of the drawing's named objects dictionary, not in
    ''' that dictionary itself. A drawing without an extension dictionary, a missing record, or any
    ''' exception yields an empty string.
    ''' </summary>
    Private Shared Function ReadSettings(ByVal Doc As Document, ByVal XRecordName As String) As String
        Dim ReturnData As String = String.Empty
        Dim trans As OpenCloseTransaction = Doc.Database.TransactionManager.StartOpenCloseTransaction
        Try
            Dim DictID As ObjectId = CType(trans.GetObject(Doc.Database.NamedObjectsDictionaryId, OpenMode.ForRead), DBObject).ExtensionDictionary
            If DictID.IsNull = False Then
                ReturnData = ReadDictionary(CType(trans.GetObject(DictID, OpenMode.ForRead), DBDictionary), XRecordName)
            End If
            trans.Commit()

        Catch ex As Exception
            trans.Abort()
        Finally
            trans.Dispose()

        End Try

        Return ReturnData
    End Function
    ''' <summary>
    ''' GetAt throws when the name is absent; that exception is caught and an empty string returned.
    ''' How the data decodes depends on the record name, as handled by GetStrFromBuffer.
    ''' </summary>
    Public Shared Function ReadDictionary(ByVal DictionaryIn As DBDictionary, ByVal XRecordName As String) As String
        Dim XRec As Xrecord
        Dim trans As OpenCloseTransaction = DictionaryIn.Database.TransactionManager.StartOpenCloseTransaction
        Dim ReturnData As String = String.Empty
        Try
            XRec = CType(trans.GetObject(DictionaryIn.GetAt(XRecordName), OpenMode.ForRead), Xrecord)
            ReturnData = GetStrFromBuffer(XRec.Data, XRecordName)
            trans.Commit()
        Catch ex As Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try

        Return ReturnData

    End Function
    ''' <summary>
    ''' Copies the bytes of Settings.xml into the HyDrawSettings record: a text entry with the file
    ''' name, a "{" control string, the file in binary chunks of up to 127 bytes, then "}". The obj
    ''' argument is not read. A 300-byte file yields chunks of 127, 127 and 46 bytes.
    ''' </summary>
    Private Shared Sub SaveDocSetting(ByVal obj As Settings, ByVal Doc As Document)
        ' PushDbmod saves the drawing's modified state so that PopDbmod can restore it, keeping
        ' this internal write from marking the drawing as changed.
        Doc.PushDbmod()

        Dim ObjectUtility As New CUtility
        Dim SettingsFile As String = ObjectUtility.SettingsFile
        Dim fi As FileInfo = New FileInfo(SettingsFile)
        Dim rb As New ResultBuffer(New TypedValue(DxfCode.Text, fi.Name))
        rb.Add(New TypedValue(DxfCode.ControlString, "{"))
        ' FileMode.Open throws if Settings.xml does not exist.
        Dim br As BinaryReader = New BinaryReader(fi.Open(FileMode.Open))
        Dim buffer() As Byte = br.ReadBytes(127)
        ' ReadBytes returns an empty array at end of file, which ends the loop; an empty file adds
        ' no binary chunks.
        While buffer.Length > 0
            rb.Add(New TypedValue(DxfCode.BinaryData, buffer))
            buffer = br.ReadBytes(127)
        End While
        br.Close()
        rb.Add(New TypedValue(DxfCode.ControlString, "}"))
        ' The document lock is held only around the dictionary write.
        Dim dl As DocumentLock = Doc.LockDocument
        AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HyDrawSettings", rb)
        dl.Dispose()
        Doc.PopDbmod()

    End Sub
    ''' <summary>
    ''' Stores EntryData as an Xrecord named EntryName in the extension dictionary of EntityID,
    ''' creating that dictionary when needed. SetAt replaces any entry of the same name, so each
    ''' save overwrites the previous record. Any exception aborts the transaction and nothing is
    ''' written. Callers lock the document first.
    ''' </summary>
    Public Shared Sub AddToExtDictionary(ByVal EntityID As ObjectId, ByVal EntryName As String, ByVal EntryData As ResultBuffer)
        Dim trans As OpenCloseTransaction = EntityID.Database.TransactionManager.StartOpenCloseTransaction
        Try
            'open entity for write & get database object
            Dim dbObject As DBObject = trans.GetObject(EntityID, OpenMode.ForWrite)

            'create new XRecord object
            Dim dataRecord As Xrecord = New Xrecord()

            'set data as properties
            dataRecord.Data = EntryData

            'open the Extension Dictionary for the entity & add the object
            Try
                ' Any exception here is ignored, and the object's ExtensionDictionary is opened
                ' below either way.
                dbObject.CreateExtensionDictionary()
            Catch
            End Try

            Dim dbDictionary As DBDictionary = CType(trans.GetObject(dbObject.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
            dbDictionary.SetAt(EntryName, dataRecord)
            ' The new Xrecord is registered with the transaction after SetAt, so it is handled at
            ' commit together with the dictionary.
            trans.AddNewlyCreatedDBObject(dataRecord, True)
            trans.Commit()
        Catch ex As Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Decodes an Xrecord according to its name. For ItemID and HoseID, the first text entry (type
    ''' code 1) is returned as it is. For HyDrawSettings, the binary entries (310) between the "{"
    ''' and "}" control strings (102) are joined in order and decoded as UTF-8; these codes match
    ''' what SaveDocSetting writes. Any other name yields an empty string.
    ''' </summary>
    Private Shared Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer, ByVal XRecordName As String) As String
        ' Number of data chunks that have to be converted
        ' from MyBuff into a String. All data chunks have all
        ' here a length of 127 Bytes except the last one with
        ' possible less.

        ' Variable that contains the array size of previous
        ' read and array stored chunk of data. Used to avoid
        ' that the array StrBytes() expands its lower bound
        ' to multiple dimensions.
        '
        Dim MyBuff() As Byte
        Dim StrBytes() As Byte
        Dim nPos As Integer
        ' Counting variable for the loop that reads the data
        ' from the XRecord object.
        Dim i As Integer = 1

        ' Current upper bound for the array StrBytes.
        Dim nNewIndex As Integer
        ' String built from StrBytes and returned by this function.
        Dim result As String = String.Empty

        ' A type index of 1 reports a text value.
        ' A type index of 310 reports binary data.
        ' A a result, when type index is 1 code will
        ' branch to return the testdata. Otherwise -
        ' type index is 310 - data that make up the length of
        ' a string are read and converted to a string which then
        ' is returned.
        '
        Dim IsStart As Boolean
        ' Walks the entries in stored order; for HyDrawSettings, binary entries before "{" are
        ' skipped, and the loop stops at "}".
        Dim iteratorResultBufferEnum As ResultBufferEnumerator = myResBuffer.GetEnumerator
        While iteratorResultBufferEnum.MoveNext
            Dim typedValueByIterator As TypedValue = iteratorResultBufferEnum.Current
            If XRecordName = "ItemID" OrElse XRecordName = "HoseID" Then
                If typedValueByIterator.TypeCode = 1 Then
                    Return typedValueByIterator.Value.ToString 'This will be the simple string value stored from SaveLastItemIDUsed
                End If
            ElseIf XRecordName = "HyDrawSettings" Then
                If typedValueByIterator.TypeCode = 102 Then
                    Select Case typedValueByIterator.Value
                        Case "{"
                            IsStart = True
                        Case "}"
                            Exit While
                    End Select
                End If
                If IsStart And typedValueByIterator.TypeCode = 310 Then
                    ' This To avoid that the array MyBuff() expands its
                    ' lower bound to multi arrays because it is dimensioned
                    ' again For a chunk with less elements And its lower
                    ' bound Is smaller than the previous one.
                    '
                    MyBuff = CType(typedValueByIterator.Value, Byte())
                    ' The first chunk starts at 0 and each later one at the current length, so
                    ' chunks of 127, 127 and 46 bytes land at 0, 127 and 254, for a 300-byte
                    ' total.
                    If i = 1 Then
                        nPos = 0
                        i = 2
                    Else
                        nPos = StrBytes.Length
                        i = i + 1
                    End If

                    ' Determine the size of the array StrBytes array to
                    ' expand it by the with the next array read and
                    ' stored chunk of data.
                    nNewIndex = (nPos _
                        + MyBuff.Length - 1)
                    ' Expand the array.
                    ReDim Preserve StrBytes(nNewIndex)
                    ' Copy data read from Xrecord into the array StrBytes().
                    MyBuff.CopyTo(StrBytes, nPos)
                End If
            End If


        End While

        ' StrBytes stays Nothing when no binary chunk was found, and the result then stays empty.
        If Not IsNothing(StrBytes) Then
            ' Convert StrBytes array into String.
            result = ByteArrayToStr(StrBytes)
        End If
        Try
            If XRecordName = "HyDrawSettings" Then
                ' Text that starts with three question marks instead of an XML declaration has
                ' them removed before it is deserialized.
                If Not result.StartsWith("<?") Then
                    If result.StartsWith("???") Then
                        result = result.Remove(0, 3)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        Return result
    End Function
    Public Shared Sub Log(ByVal str As String)
    End Sub
    Public Shared Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        ' Decodes as UTF-8, the default encoding of the StreamWriter that writes Settings.xml.
        Dim result As String = New UTF8Encoding().GetString(dBytes)
        Return result
    End Function
    ''' <summary>
    ''' Stores the given ID as a text entry in the ItemID record, replacing the previous one.
    ''' AddToExtDictionary makes the write in its own transaction, under a document lock;
    ''' GetNewItemID reads this record to compute the next ID.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsed(ByVal LastItemIDUsed As String, ByVal Doc As Document)
        Dim trans As Transaction = Doc.Database.TransactionManager.StartTransaction
        Try
            Dim rb As New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            Dim dl As DocumentLock = Doc.LockDocument
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ItemID", rb)
            dl.Dispose()

            trans.Commit()
        Catch ex As Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Also writes the ID into the first attribute tagged ITEM# of the block reference oEntityId.
    ''' The document stays locked for the whole method, and the lock is released in Finally.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsed(ByVal oEntityId As ObjectId, ByVal LastItemIDUsed As String, ByVal Doc As Document)

        Dim trans As Transaction = oEntityId.Database.TransactionManager.StartTransaction
        Dim dl As DocumentLock = Doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim rb As ResultBuffer
        Try
            rb = New ResultBuffer(New TypedValue(1, LastItemIDUsed))

            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ItemID", rb)
            ' The cast requires a block reference; anything else throws, and the catch aborts this
            ' transaction.
            Dim attColl As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = CType(trans.GetObject(oEntityId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockReference).AttributeCollection
            Dim attRef As AttributeReference
            For Each arId As ObjectId In attColl
                attRef = CType(trans.GetObject(arId, OpenMode.ForWrite), AttributeReference)
                If attRef.Tag = "ITEM#" Then
                    attRef.TextString = LastItemIDUsed
                    attRef.Dispose()
                    Exit For
                End If

            Next

            trans.Commit()

        Catch ex As Exception
            trans.Abort()
        Finally
            dl.Dispose()
            trans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Computes, but does not store, the ID after the last saved ItemID, or "1" when none is
    ''' stored. Two calls without SaveLastItemIDUsed in between return the same value.
    ''' </summary>
    Public Shared Function GetNewItemID(ByVal Doc As Document) As String
        ' This Function will return next number to be used
        ' this function returns a string value containing the new item number i.e, 2,3,4,A,B,D,a,b,...much more we want
        Dim LastItemID As String = String.Empty
        LastItemID = ReadSettings(Doc, "ItemID")
        If LastItemID.Trim = String.Empty Then
            Return 1
        Else
            Return GetNewItemID(LastItemID)
        End If

    End Function
    ''' <summary>
    ''' Whole integers are incremented: "7" gives "8". Other text is split by SplitText into a
    ''' prefix (LastPart) and a tail (FirstPart), the tail being the trailing run of digits or,
    ''' failing that, the last character. A numeric tail is incremented: "AB12" gives "AB13". A
    ''' letter tail moves to the next character: "AB" gives "AC".
    ''' </summary>
    Public Shared Function GetNewItemID(ByVal CurrentID As String) As String
        ' This Function will return next number to be used
        ' this function returns a string value containing the new item number i.e, 2,3,4,A,B,D,a,b,...much more we want
        Dim LastItemID As String = CurrentID
        Dim LastComponentID As Integer = 0
        If LastItemID.Trim = String.Empty Then
            Return 1
        ElseIf Integer.TryParse(LastItemID, LastComponentID) Then 'in case of simple integer string like 1,2,3...
            LastComponentID = LastComponentID + 1
            Return LastComponentID.ToString
        Else
            Dim FirstPart As String = String.Empty
            Dim LastPart As String = String.Empty
            If LastItemID.Length > 1 Then
                'we have multiple charactors in the string. (it might not have any integer part at all)
                Call SplitText(LastItemID, LastPart, FirstPart)
            Else
                'it should have a single charactor of alphabet like a,b,c,d or A,B,C...
                FirstPart = LastItemID
                ' A single non-numeric character has no prefix: "a" becomes its own tail.
                LastPart = String.Empty
            End If

            'get the ascii value of the next part
            Dim LastCharID As Integer
            'check if we can convert it to integer
            If Integer.TryParse(FirstPart, LastCharID) Then
            Else
                'Not an integer
                LastCharID = Convert.ToInt32(Convert.ToChar(FirstPart))
                'increment the charactor char
                If Char.ToUpper(CChar(FirstPart), New Globalization.CultureInfo("en-US")) = "Z" Then ' It will restart from A on arrival to Z
                    ' Z or z wraps back to A or a (code minus 25) and carries into the prefix: "Z"
                    ' gives "ZA", "z" gives "za", and "AZ" gives "BA" through ChangeFirstPart.
                    LastCharID = LastCharID - 25
                    If LastPart = String.Empty Then
                        LastPart = FirstPart
                    Else
                        LastPart = ChangeFirstPart(LastPart)
                    End If
                    Return LastPart & Convert.ToChar(LastCharID)
                Else
                    ' Any other single character steps to the next character code: "b" gives "c"
                    ' and "B" gives "C".
                    LastCharID = LastCharID + 1
                    Return LastPart & Convert.ToChar(LastCharID)
                End If

            End If

            'increment the char int value
            If LastCharID < 0 Then
                ' A negative tail appears because TryParse accepts a leading minus sign: "A-3"
                ' splits into "A" and "-3" and becomes "A-4".
                LastCharID = LastCharID - 1
                'convert it back to char 
                Return LastPart + LastCharID.ToString
            Else
                LastCharID = LastCharID + 1
                'convert it back to char 
                Return LastPart + LastCharID.ToString
            End If


        End If
    End Function
    ''' <summary>
    ''' Advances the last character of the prefix by one within A–Y or a–y. A final Z or z is kept
    ''' and a new A or a appended, so "AZ" gives "AZA". Any other last character, or a blank prefix,
    ''' leaves the text unchanged.
    ''' </summary>
    Private Shared Function ChangeFirstPart(ByVal FPart As String) As String
        If FPart.Trim = String.Empty Then
            Return FPart
        End If
        Dim FPartAsc As Integer = Convert.ToInt32(Convert.ToChar(FPart.Substring(FPart.Length - 1)))
        If FPartAsc > 64 And FPartAsc < 90 Then
            Return FPart.Substring(0, FPart.Length - 1) & Convert.ToChar(FPartAsc + 1)
        ElseIf FPartAsc = 90 Then
            Return FPart & "A"
        ElseIf FPartAsc > 96 And FPartAsc < 122 Then
            Return FPart.Substring(0, FPart.Length - 1) & Convert.ToChar(FPartAsc + 1)
        ElseIf FPartAsc = 122 Then
            Return FPart & "a"
        End If
        Return FPart
    End Function
    ''' <summary>
    ''' Takes ever longer suffixes until one no longer parses as an integer, then splits before it.
    ''' "AB12" gives "AB" and "12". When the last character is not a digit, the split falls just
    ''' before it, so "AB" gives "A" and "B". GetNewItemID receives the prefix in LastPart and the
    ''' tail in FirstPart.
    ''' </summary>
    Public Shared Sub SplitText(ByVal TextToSplit As String, ByRef FisrtPart As String, ByRef Secondpart As String)
        'Function to split the string and return the two string containing the 
        'First and second part seperately
        Dim strLen As Integer = TextToSplit.Length
        For i As Integer = 1 To strLen
            Secondpart = TextToSplit.Substring(strLen - i)
            FisrtPart = TextToSplit.Substring(0, strLen - i)
            Dim SecondPartint As Integer = 0
            If Integer.TryParse(Secondpart, SecondPartint) Then
                'do nothing
            Else
                If i > 1 Then
                    Secondpart = TextToSplit.Substring(strLen - (i - 1))
                    FisrtPart = TextToSplit.Substring(0, strLen - (i - 1))
                    Exit For
                Else
                    Exit For
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same as SaveLastItemIDUsed but into the HoseID record, so hose and item numbering advance
    ''' independently.
    ''' </summary>
    Public Shared Sub SaveLastHoseIDUsed(ByVal LastItemIDUsed As String, ByVal Doc As Document)
        Dim trans As Transaction = Doc.Database.TransactionManager.StartTransaction
        Try
            Dim rb As New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            Dim dl As DocumentLock = Doc.LockDocument
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HoseID", rb)
            dl.Dispose()

            trans.Commit()
        Catch ex As Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Writes the HoseID record and the block's first ITEM# attribute, following the steps of the
    ''' ItemID overload.
    ''' </summary>
    Public Shared Sub SaveLastHoseIDUsed(ByVal oEntityId As ObjectId, ByVal LastItemIDUsed As String, ByVal Doc As Document)

        Dim trans As Transaction = oEntityId.Database.TransactionManager.StartTransaction
        Dim dl As DocumentLock = Doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim rb As ResultBuffer
        Try
            rb = New ResultBuffer(New TypedValue(1, LastItemIDUsed))

            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HoseID", rb)
            Dim attColl As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = CType(trans.GetObject(oEntityId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockReference).AttributeCollection
            Dim attRef As AttributeReference
            For Each arId As ObjectId In attColl
                attRef = CType(trans.GetObject(arId, OpenMode.ForWrite), AttributeReference)
                If attRef.Tag = "ITEM#" Then
                    attRef.TextString = LastItemIDUsed
                    attRef.Dispose()
                    Exit For
                End If

            Next

            trans.Commit()

        Catch ex As Exception
            trans.Abort()
        Finally
            dl.Dispose()
            trans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Next hose ID from the HoseID record, by the same rules as GetNewItemID; it is not stored
    ''' until SaveLastHoseIDUsed runs.
    ''' </summary>
    Public Shared Function GetNewHoseID(ByVal Doc As Document) As String
        ' This Function will return next number to be used
        ' this function returns a string value containing the new item number i.e, 2,3,4,A,B,D,a,b,...much more we want
        Dim LastItemID As String = String.Empty
        LastItemID = ReadSettings(Doc, "HoseID")
        If LastItemID.Trim = String.Empty Then
            Return 1
        Else
            Return GetNewItemID(LastItemID)
        End If

    End Function
    ''' <summary>
    ''' Get the index of the balloon type as per string passed by the caller.
    ''' </summary>
    ''' <param name="BalloonTypeString">String representation of the balloon type.</param>
    ''' <returns>Integer index of the balloon type.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetBalloonTypeIndex(ByVal BalloonTypeString As String) As Settings.EnumBalloonType
        ' Compares the text with the localized names from ResManager in the order listed, so
        ' callers must pass the display text of the current language; unmatched text maps to
        ' kNone.
        Dim objRes As New ResManager
        Select Case BalloonTypeString
            Case objRes.GetString("None")
                Return Settings.EnumBalloonType.kNone
            Case objRes.GetString("Circle")
                Return Settings.EnumBalloonType.kCircle
            Case objRes.GetString("Oval")
                Return Settings.EnumBalloonType.kOval
            Case objRes.GetString("Rectangle")
                Return Settings.EnumBalloonType.kRectangle
            Case objRes.GetString("RoundedRectangle")
                Return Settings.EnumBalloonType.kRoundedRectangle
            Case objRes.GetString("Hexagon")
                Return Settings.EnumBalloonType.kHexagon
            Case Else
                Return Settings.EnumBalloonType.kNone
        End Select
    End Function

    ''' <summary>
    ''' Loads Config.xml into PathConfiguration. A missing or unparsable file leaves a default
    ''' PathConfig, and nothing is written back until a setter runs. When the machine-wide folder is
    ''' not writable, reading ConfigFile first seeds Config.xml into the per-user folder.
    ''' </summary>
    Private Sub ReadConfig()
        Try
            PathConfiguration = New PathConfig
            Dim serializer As XmlSerializer = New XmlSerializer(GetType(PathConfig))
            Dim SR As StreamReader = Nothing
            Dim SettingFIle As String = ConfigFile
            Try
                SR = New StreamReader((SettingFIle))
                PathConfiguration = CType(serializer.Deserialize(SR), PathConfig)
                SR.Close()
            Catch ex As Exception
                PathConfiguration = New PathConfig
            End Try
            serializer = Nothing
            SR = Nothing
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' The unit helpers return a label with a leading space, ready to append after a number: 5
    ''' &amp; GetFlowUnit(kImperial) gives "5 gpm". Any unit type other than kImperial gets the
    ''' metric label.
    ''' </summary>
    Public Shared Function GetFlowUnit(ByVal DrawingUnit As Settings.EnumUnitType) As String
        If DrawingUnit = Settings.EnumUnitType.kImperial Then
            Return " gpm"
        Else
            Return " lpm"
        End If
    End Function
    Public Shared Function GetVelocityUnit(ByVal DrawingUnit As Settings.EnumUnitType) As String
        If DrawingUnit = Settings.EnumUnitType.kImperial Then
            Return " ft/s"
        Else
            Return " m/s"
        End If
    End Function
    Public Shared Function GetPressureUnit(ByVal DrawingUnit As Settings.EnumUnitType) As String
        If DrawingUnit = Settings.EnumUnitType.kImperial Then
            Return " psi"
        Else
            Return " bar"
        End If
    End Function
    Public Shared Function GetLengthUnit(ByVal DrawingUnit As Settings.EnumUnitType) As String
        If DrawingUnit = Settings.EnumUnitType.kImperial Then
            Return " in"
        Else
            Return " mm"
        End If
    End Function


    ''' <summary>
    ''' Serializes the entire PathConfiguration over Config.xml in the current settings folder. A
    ''' failure is shown in a message box rather than thrown, so the calling setter completes with
    ''' the in-memory value already changed.
    ''' </summary>
    Private Sub SaveConfigFile()
        Dim rm As New ResManager
        Try
            Dim strCFGFile As String = ConfigFile
            Dim serializer As XmlSerializer = New XmlSerializer(GetType(PathConfig))
            Dim SR As StreamWriter = New StreamWriter((strCFGFile))
            serializer.Serialize(SR, PathConfiguration)
            SR.Close()
            SR = Nothing

        Catch e As Exception
            MsgBox(rm.GetString("ErrorMsg") + "! " + e.Message)
        End Try
        rm = Nothing
    End Sub

    ''' <summary>
    ''' Recenters a form whose horizontal position lies partly off the primary screen.
    ''' </summary>
    Public Shared Sub GetFormLocationAsPerScreen(ByVal OForm As System.Windows.Forms.Form)
        Dim Location As Drawing.Point = OForm.Location
        ' Only applies with exactly one screen; with several, the form's position is left as it
        ' is.
        If Screen.AllScreens.Length = 1 Then
            If Location.X > Screen.PrimaryScreen.Bounds.Width Or Location.X < 0 Or (Location.X + OForm.Width) > Screen.PrimaryScreen.Bounds.Width Then
                ' Centers on the primary screen. With a 1920 × 1080 screen and a 400 × 300 form at
                ' X = 1700 (right edge 2100), the result is X = 760, Y = 390. Only the horizontal
                ' position triggers the move.
                Dim X As Integer = (Screen.PrimaryScreen.Bounds.Width / 2) - (OForm.Width / 2)
                Dim Y As Integer = (Screen.PrimaryScreen.Bounds.Height / 2) - (OForm.Height / 2)
                OForm.StartPosition = System.Windows.Forms.FormStartPosition.Manual
                OForm.Left = X
                OForm.Top = Y
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holder for Config.xml. XmlSerializer writes each public read-write property as an element,
    ''' so renaming a property changes its element name, and existing files no longer fill it.
    ''' </summary>
    Public Class PathConfig

        Property QMUserName() As String
            Get
                Return strQMUserName
            End Get
            Set(ByVal value As String)
                strQMUserName = value
            End Set
        End Property
        Property IsSettingsMigrated() As Boolean
            Get
                Return bolSettingsMigrated
            End Get
            Set(ByVal value As Boolean)
                bolSettingsMigrated = value
            End Set
        End Property
        Property QMPassword() As String
            Get
                Return strQMPassword
            End Get
            Set(ByVal value As String)
                strQMPassword = value
            End Set
        End Property
        Property UseMDToolsData() As Boolean
            Get
                Return bolUseMDToolsData
            End Get
            Set(ByVal value As Boolean)
                bolUseMDToolsData = value
            End Set
        End Property
        Property MDToolsLibraryPath() As String
            Get
                Return mvrMDToolsLibraryPath
            End Get
            Set(ByVal value As String)
                mvrMDToolsLibraryPath = value
            End Set
        End Property
        Property LockComputerName() As String
            Get
                Return mvarLockComputerName
            End Get
            Set(ByVal value As String)
                mvarLockComputerName = value
            End Set
        End Property
        ''' <summary>
        ''' Integer here, while CUtility exposes it as a Boolean through the text "1" or "0".
        ''' </summary>
        Property LockIsStandAlone() As Integer
            Get
                Return mvrIsStandAlone
            End Get
            Set(ByVal value As Integer)
                mvrIsStandAlone = value
            End Set
        End Property
        Property IsLocalData() As Boolean
            Get
                Return mvrIsLocalData
            End Get
            Set(ByVal value As Boolean)
                mvrIsLocalData = value
            End Set
        End Property

        Property IsLocalDataPermission() As Boolean
            Get
                Return mvrIsLocalDataPermission
            End Get
            Set(ByVal value As Boolean)
                mvrIsLocalDataPermission = value
            End Set
        End Property
        Property IsCorporateDataPermission() As Boolean
            Get
                Return mvrIscorporateDataPermission
            End Get
            Set(ByVal value As Boolean)
                mvrIscorporateDataPermission = value

            End Set
        End Property
        ''' <summary>
        ''' Integer here; CUtility's String property converts on each access.
        ''' </summary>
        Property LockServerPort() As Integer
            Get
                Return mvrLockServerPort
            End Get
            Set(ByVal value As Integer)
                mvrLockServerPort = value
            End Set
        End Property
        Property ProductSerialNumber() As String
            Get
                Return mvrProductSerialNumber
            End Get
            Set(ByVal value As String)
                mvrProductSerialNumber = value
            End Set
        End Property
        Property SolenoidNamingStyle() As String
            Get
                Return mvrSolenoidNamingStyle
            End Get
            Set(ByVal value As String)
                mvrSolenoidNamingStyle = value
            End Set
        End Property
        ''' <summary>
        ''' The active paths; setting IsLocalData in CUtility copies the local or the corporate set
        ''' into these three.
        ''' </summary>
        Property DataLibraryPath() As String
            Get
                Return mvarDataLibraryPath
            End Get
            Set(ByVal value As String)
                mvarDataLibraryPath = value
            End Set
        End Property
        Property SymbolLibraryPath() As String
            Get
                Return mvrSymbolLibraryPath
            End Get
            Set(ByVal value As String)
                mvrSymbolLibraryPath = value
            End Set
        End Property
        Property SubSystemDataPath() As String
            Get
                Return mvrsubSystemDataPath
            End Get
            Set(ByVal value As String)
                mvrsubSystemDataPath = value
            End Set
        End Property
        Property LocalDataLibraryPath() As String
            Get
                Return mvarLocalDataLibraryPath
            End Get
            Set(ByVal value As String)
                mvarLocalDataLibraryPath = value
            End Set
        End Property
        Property LocalSymbolLibraryPath() As String
            Get
                Return mvrLocalSymbolLibraryPath
            End Get
            Set(ByVal value As String)
                mvrLocalSymbolLibraryPath = value
            End Set
        End Property
        Property LocalSubSystemDataPath() As String
            Get
                Return mvrLocalsubSystemDataPath
            End Get
            Set(ByVal value As String)
                mvrLocalsubSystemDataPath = value
            End Set
        End Property
        Property CorporateDataLibraryPath() As String
            Get
                Return mvarCorporateDataLibraryPath
            End Get
            Set(ByVal value As String)
                mvarCorporateDataLibraryPath = value
            End Set
        End Property
        Property CorporateSymbolLibraryPath() As String
            Get
                Return mvrCorporateSymbolLibraryPath
            End Get
            Set(ByVal value As String)
                mvrCorporateSymbolLibraryPath = value
            End Set
        End Property
        Property CorporateSubSystemDataPath() As String
            Get
                Return mvrCorporatesubSystemDataPath
            End Get
            Set(ByVal value As String)
                mvrCorporatesubSystemDataPath = value
            End Set
        End Property
        Property LockAppId() As String
            Get
                Return mvrLockAppId
            End Get
            Set(ByVal value As String)
                mvrLockAppId = value
            End Set
        End Property
        ''' <summary>
        ''' A String property over a Boolean field, so values convert between True/False and text on
        ''' each access; CUtility exposes it as a Boolean.
        ''' </summary>
        Property ERPIsOnline() As String
            Get
                Return mvarERPIsOnline
            End Get
            Set(ByVal value As String)
                mvarERPIsOnline = value
            End Set
        End Property

        Property ERPPath() As String
            Get
                Return mvarERPPath
            End Get
            Set(ByVal value As String)
                mvarERPPath = value
            End Set
        End Property

        Property ERPOnlinePath() As String
            Get
                Return mvarERPOnlinePath
            End Get
            Set(ByVal value As String)
                mvarERPOnlinePath = value
            End Set
        End Property

        Property PortSymbol() As String
            Get
                Return mvrPortSymbol
            End Get
            Set(ByVal Value As String)
                mvrPortSymbol = Value
            End Set
        End Property
        Property ERPSearchUsingModelCode() As Boolean
            Get
                Return mvarERPSearchUsingModelCode
            End Get
            Set(ByVal Value As Boolean)
                mvarERPSearchUsingModelCode = Value
            End Set
        End Property

        Property ERPColumnName() As String
            Get
                Return mvarERPColumnName
            End Get
            Set(ByVal Value As String)
                mvarERPColumnName = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults used when Config.xml is missing or unreadable: stand-alone set to 1, lock
        ''' server port 8085, port symbol "Circle", ERP search by model code on, every path and
        ''' credential empty, and both data permissions off.
        ''' </summary>
        Sub New()
            mvarLockComputerName = String.Empty
            mvrIsStandAlone = 1
            mvrLockServerPort = 8085
            mvrProductSerialNumber = "CAD 2018-Trial"
            mvrSolenoidNamingStyle = String.Empty
            mvarDataLibraryPath = String.Empty
            mvrSymbolLibraryPath = String.Empty
            mvrsubSystemDataPath = String.Empty
            mvarLocalDataLibraryPath = String.Empty
            mvrLocalSymbolLibraryPath = String.Empty
            mvrLocalsubSystemDataPath = String.Empty
            mvarCorporateDataLibraryPath = String.Empty
            mvrCorporateSymbolLibraryPath = String.Empty
            mvrCorporatesubSystemDataPath = String.Empty
            mvrLockAppId = String.Empty
            mvrIsLocalDataPermission = False
            mvrIscorporateDataPermission = False
            mvrIsLocalData = False
            mvrMDToolsLibraryPath = String.Empty
            bolUseMDToolsData = False
            strQMPassword = String.Empty
            strQMUserName = String.Empty
            bolSettingsMigrated = False
            mvrPortSymbol = "Circle"
            mvarERPPath = String.Empty
            mvarERPOnlinePath = String.Empty
            mvarERPIsOnline = False
            mvarERPSearchUsingModelCode = True
            mvarERPColumnName = String.Empty
        End Sub

        Private mvarLockComputerName As String

        Private mvrIsStandAlone As Integer
        Private mvrLockServerPort As Integer
        Private mvrProductSerialNumber As String
        Private mvrSolenoidNamingStyle As String
        Private mvarDataLibraryPath As String

        Private mvrSymbolLibraryPath As String
        Private mvrsubSystemDataPath As String
        Private mvarLocalDataLibraryPath As String

        Private mvrLocalSymbolLibraryPath As String
        Private mvrLocalsubSystemDataPath As String
        Private mvarCorporateDataLibraryPath As String
        Private mvrCorporateSymbolLibraryPath As String
        Private mvrCorporatesubSystemDataPath As String
        Private mvrLockAppId As String

        Private mvrIsLocalDataPermission As Boolean
        Private mvrIscorporateDataPermission As Boolean
        Private mvrIsLocalData As Boolean

        'added the property, for the library that will be used by the mdToolsStyle
        Private mvrMDToolsLibraryPath As String
        'added the boolean to check whether to use the previous method or use the table from the MD ERP System
        Private bolUseMDToolsData As Boolean
        ''' <summary>
        ''' Holds the bit string produced by SavePassword, not the readable password.
        ''' </summary>
        Private strQMPassword As String
        Private strQMUserName As String
        Private bolSettingsMigrated As Boolean
        'Variables for Setting the New Configuration Stuff
        Private mvrPortSymbol As String
        Private mvarERPPath As String
        Private mvarERPOnlinePath As String
        Private mvarERPIsOnline As Boolean
        Private mvarERPSearchUsingModelCode As Boolean
        Private mvarERPColumnName As String
    End Class

End Class
