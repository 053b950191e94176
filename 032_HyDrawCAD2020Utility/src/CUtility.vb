' Holds the add-in's machine and user configuration and the data it stores inside AutoCAD
' drawings. Constructing a CUtility deserializes Config.xml, or a file the caller names, into the
' nested PathConfig. Instance properties wrap that object, and many of their setters write the
' whole object back at once through SaveConfigFile. Settings files are found through
' LocalSettingsPath, which uses the shared settings folder when it can be written and otherwise
' fills a per-user folder from the shared copies or from embedded defaults. Shared methods move a
' Settings object between the global Settings.xml and xrecords on the drawing's named objects
' dictionary, and keep item, hose and component counters there that the GetNew functions advance.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports vest = VestLocalization

<Microsoft.VisualBasic.ComClass("2126F243-69E1-43AC-ACEE-B2A932EB48F3", "EC66B2B8-CE85-4598-9C01-3A955896B71D", "213FA69D-04AE-4479-9E7D-82B0A6211646")>
Public Class CUtility
    ''' <summary>
    ''' These three constants repeat the GUIDs passed to ComClass on the class. COM clients identify
    ''' the class, its interface and its event interface by them, so the constants and the attribute
    ''' arguments must stay identical and must not change once clients are registered.
    ''' </summary>
    Public Const ClassId As String = "2126F243-69E1-43AC-ACEE-B2A932EB48F3"
    Public Const InterfaceId As String = "EC66B2B8-CE85-4598-9C01-3A955896B71D"
    Public Const EventsId As String = "213FA69D-04AE-4479-9E7D-82B0A6211646"

    ''' <summary>
    ''' Returned by GetDrawingUnitLength. The explicit values 1 and 2 are what COM callers receive,
    ''' so they should keep these numbers.
    ''' </summary>
    Public Enum EnumDrawingLengthUnit
        kInch = 1
        kMm = 2
    End Enum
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
    ''' Set by ReadConfig during either constructor. ReadConfig assigns a default PathConfig before
    ''' it opens any file, so this field is already set when the config file is missing or
    ''' unreadable, and the properties that dereference it do not fail.
    ''' </summary>
    Private PathConfiguration As PathConfig
    Private Const TotalSymbolsAllowedIndemo = 10
    Private Const TotalComponentsAllowedIndemo = 5

    ''' <summary>
    ''' Serialized by XmlSerializer to and from Config.xml. The serializer creates an instance with
    ''' the parameterless constructor and sets only the elements it finds, so the field initializers
    ''' below supply the values for any element missing from an older or hand-edited file.
    ''' </summary>
    Class PathConfig
        Private mvarLockComputerName As String = String.Empty
        ''' <summary>
        ''' Kept as an integer, 1 or 0. The outer LockIsStandAlone property turns it into a Boolean
        ''' and treats any other value as stand-alone.
        ''' </summary>
        Private mvrIsStandAlone As Integer = 1
        ''' <summary>
        ''' Default used until a saved Config.xml supplies its own port.
        ''' </summary>
        Private mvrLockServerPort As Integer = 8085
        Private mvrProductSerialNumber As String = "CAD 2020-Trial"
        Private mvrSolenoidNamingStyle As String = String.Empty

        Private mvarDataLibraryPath As String = String.Empty
        Private mvrSymbolLibraryPath As String = String.Empty
        Private mvrsubSystemDataPath As String = String.Empty
        Private mvarLocalDataLibraryPath As String = String.Empty
        Private mvrLocalSymbolLibraryPath As String = String.Empty
        Private mvrLocalsubSystemDataPath As String = String.Empty
        Private mvarCorporateDataLibraryPath As String = String.Empty
        Private mvrCorporateSymbolLibraryPath As String = String.Empty
        Private mvrCorporatesubSystemDataPath As String = String.Empty

        Private mvrLockAppId As String = String.Empty

        ''' <summary>
        ''' Which of these two flags applies is decided elsewhere. IsLocalDataPermission and
        ''' CheckDataWritePermission look at UseSQLLibrary first and then at IsLocalData.
        ''' </summary>
        Private mvrIsLocalDataPermission As Boolean = False
        Private mvrIscorporateDataPermission As Boolean = False

        ''' <summary>
        ''' Chooses between the local and the corporate path triplets. The outer IsLocalData setter
        ''' copies the chosen triplet into the active DataLibraryPath, SymbolLibraryPath and
        ''' SubSystemDataPath. Setting this property directly copies nothing.
        ''' </summary>
        Private mvrIsLocalData As Boolean = False
        Private mvrMDToolsLibraryPath As String = String.Empty
        Private bolUseMDToolsData As Boolean = False
        ''' <summary>
        ''' Holds the binary-digit text made by SavePassword, not the typed password. The outer
        ''' QMPassword property decodes it with ReadPassword.
        ''' </summary>
        Private strQMPassword As String = String.Empty
        Private strQMUserName As String = String.Empty
        Private bolSettingsMigrated As Boolean = False
        Private mvrPortSymbol As String = "Circle"
        ''' <summary>
        ''' True by default, so a Config.xml that lacks this element reads back as a fresh install.
        ''' </summary>
        Dim mvarIsNewlyInstalled As Boolean = True

        Private mvarERPPath As String = String.Empty
        Private mvarERPOnlinePath As String = String.Empty
        ''' <summary>
        ''' The field is Boolean, but the ERPIsOnline property below exposes it as String, so values
        ''' pass through text conversion on each get and set.
        ''' </summary>
        Private mvarERPIsOnline As Boolean = False
        Private mvarERPSearchUsingModelCode As Boolean = True
        Private mvarERPColumnName As String = String.Empty
#Region "SQL Libarary Parameters"
        ''' <summary>
        ''' When UseSQLLibrary is True, the outer DataPath, SymbolLibraryPath, SubSystemDataPath and
        ''' IsLocalDataPermission read the SQL values in this region instead of the file-based paths
        ''' and flags.
        ''' </summary>
        Private mvarUseMDToolsSQLLibrary As Boolean = False
        Private mvarUseSQLLibrary As Boolean = False
        Private mvarSQLServerName As String
        Private mvarSQLUserName As String
        Private mvarSQLPwd As String
        Private mvarSQLSymbolLibraryPath As String
        Private mvarSQLSubSystemDataPath As String
        Private mvarSQLEnableLibModification As Boolean = True
        Private mvarSQLUserConfigurable As Boolean = False
        ''' <summary>
        ''' Database names used when Config.xml has no SQL entries. The component, geometry and main
        ''' data names all default to the same database.
        ''' </summary>
        Private mvarComponentData As String = "HyDrawData"
        Private mvarGeometryData As String = "HyDrawData"
        Private mvarHyDrawData As String = "HyDrawData"
        Private mvarInchMDToolsDatabase As String = "InchMDToolsLibrary"
        Private mvarMMMDToolsDatabase As String = "MMMDToolsLibrary"
        Private mvarCommonMDToolsDatabase As String = "InchMDToolsLibrary"


        ''' <summary>
        ''' The properties below pass values straight through. XmlSerializer writes each public
        ''' property as an element named after it, so renaming a property changes the Config.xml
        ''' format, and a value saved under the old name is lost on the next read because the
        ''' default is used instead.
        ''' </summary>
        Public Property QMUserName As String
            Get
                Return strQMUserName
            End Get
            Set(value As String)
                strQMUserName = value
            End Set
        End Property
        Public Property IsSettingsMigrated As Boolean
            Get
                Return bolSettingsMigrated
            End Get
            Set(value As Boolean)
                bolSettingsMigrated = value
            End Set
        End Property
        Public Property QMPassword As String
            Get
                Return strQMPassword
            End Get
            Set(value As String)
                strQMPassword = value
            End Set
        End Property
        Public Property UseMDToolsData As Boolean
            Get
                Return bolUseMDToolsData
            End Get
            Set(value As Boolean)
                bolUseMDToolsData = value
            End Set
        End Property
        Public Property MDToolsLibraryPath As String
            Get
                Return mvrMDToolsLibraryPath
            End Get
            Set(value As String)
                mvrMDToolsLibraryPath = value
            End Set
        End Property
        Public Property LockComputerName() As String
            Get
                Return mvarLockComputerName
            End Get
            Set(ByVal value As String)
                mvarLockComputerName = value
            End Set
        End Property
        ''' <summary>
        ''' Integer in the file. The outer wrapper of the same name converts it to and from Boolean,
        ''' as 1 or 0.
        ''' </summary>
        Public Property LockIsStandAlone() As Integer
            Get
                Return mvrIsStandAlone
            End Get
            Set(ByVal value As Integer)
                mvrIsStandAlone = value
            End Set
        End Property
        Public Property IsLocalData As Boolean

            Get
                Return mvrIsLocalData
            End Get
            Set(value As Boolean)
                mvrIsLocalData = value
            End Set
        End Property
        Public Property IsLocalDataPermission As Boolean
            Get
                Return mvrIsLocalDataPermission
            End Get
            Set(value As Boolean)
                mvrIsLocalDataPermission = value
            End Set
        End Property
        Public Property IsCorporateDataPermission As Boolean
            Get
                Return mvrIscorporateDataPermission
            End Get
            Set(value As Boolean)
                mvrIscorporateDataPermission = value
            End Set
        End Property

        ''' <summary>
        ''' Integer here. The outer LockServerPort exposes it as String and converts it on each
        ''' access.
        ''' </summary>
        Public Property LockServerPort() As Integer
            Get
                Return mvrLockServerPort
            End Get
            Set(ByVal value As Integer)
                mvrLockServerPort = value
            End Set
        End Property

        Public Property ProductSerialNumber() As String
            Get
                Return mvrProductSerialNumber
            End Get
            Set(ByVal value As String)
                mvrProductSerialNumber = value
            End Set
        End Property
        Public Property SolenoidNamingStyle() As String
            Get
                Return mvrSolenoidNamingStyle
            End Get
            Set(ByVal value As String)
                mvrSolenoidNamingStyle = value
            End Set
        End Property
        Public Property DataLibraryPath() As String
            Get
                Return mvarDataLibraryPath
            End Get
            Set(ByVal value As String)
                mvarDataLibraryPath = value
            End Set
        End Property

        Public Property SymbolLibraryPath() As String
            Get
                Return mvrSymbolLibraryPath
            End Get
            Set(ByVal value As String)
                mvrSymbolLibraryPath = value
            End Set
        End Property

        Public Property SubSystemDataPath() As String
            Get
                Return mvrsubSystemDataPath
            End Get
            Set(ByVal value As String)
                mvrsubSystemDataPath = value
            End Set
        End Property
        Public Property LocalDataLibraryPath() As String
            Get
                Return mvarLocalDataLibraryPath
            End Get
            Set(ByVal value As String)
                mvarLocalDataLibraryPath = value
            End Set
        End Property

        Public Property LocalSymbolLibraryPath() As String
            Get
                Return mvrLocalSymbolLibraryPath
            End Get
            Set(ByVal value As String)
                mvrLocalSymbolLibraryPath = value
            End Set
        End Property

        Public Property LocalSubSystemDataPath() As String
            Get
                Return mvrLocalsubSystemDataPath
            End Get
            Set(ByVal value As String)
                mvrLocalsubSystemDataPath = value
            End Set
        End Property
        Public Property CorporateDataLibraryPath() As String
            Get
                Return mvarCorporateDataLibraryPath
            End Get
            Set(ByVal value As String)
                mvarCorporateDataLibraryPath = value
            End Set
        End Property

        Public Property CorporateSymbolLibraryPath() As String
            Get
                Return mvrCorporateSymbolLibraryPath
            End Get
            Set(ByVal value As String)
                mvrCorporateSymbolLibraryPath = value
            End Set
        End Property

        Public Property CorporateSubSystemDataPath() As String
            Get
                Return mvrCorporatesubSystemDataPath
            End Get
            Set(ByVal value As String)
                mvrCorporatesubSystemDataPath = value
            End Set
        End Property
        Public Property LockAppId() As String
            Get
                Return mvrLockAppId
            End Get
            Set(ByVal value As String)
                mvrLockAppId = value
            End Set
        End Property
        ''' <summary>
        ''' Declared As String over a Boolean field. Assigning "True" or "False" converts to the
        ''' field, the getter returns "True" or "False", and text that cannot be converted to
        ''' Boolean throws during the set.
        ''' </summary>
        Public Property ERPIsOnline As String
            Get
                Return mvarERPIsOnline
            End Get
            Set(value As String)
                mvarERPIsOnline = value
            End Set
        End Property
        Public Property ERPPath As String
            Get
                Return mvarERPPath
            End Get
            Set(value As String)
                mvarERPPath = value
            End Set
        End Property
        Public Property ERPOnlinePath As String
            Get
                Return mvarERPOnlinePath
            End Get
            Set(value As String)
                mvarERPOnlinePath = value
            End Set
        End Property
        Public Property PortSymbol As String
            Get
                Return mvrPortSymbol
            End Get
            Set(value As String)
                mvrPortSymbol = value
            End Set
        End Property
        Public Property ERPSearchUsingModelCode As Boolean
            Get
                Return mvarERPSearchUsingModelCode
            End Get
            Set(value As Boolean)
                mvarERPSearchUsingModelCode = value
            End Set
        End Property
        Public Property ERPColumnName As String
            Get
                Return mvarERPColumnName
            End Get
            Set(value As String)
                mvarERPColumnName = value
            End Set
        End Property
        Property UseMDToolsSQLLibrary As Boolean
            Get
                Return mvarUseMDToolsSQLLibrary
            End Get
            Set(value As Boolean)
                mvarUseMDToolsSQLLibrary = value
            End Set
        End Property
        Property UseSQLLibrary As Boolean
            Get
                Return mvarUseSQLLibrary
            End Get
            Set(value As Boolean)
                mvarUseSQLLibrary = value
            End Set
        End Property
        ''' <summary>
        ''' Persisted like the others. The outer IsNewlyInstalled setter saves Config.xml straight
        ''' away.
        ''' </summary>
        Public Property IsNewlyInstalled As Boolean
            Get
                Return mvarIsNewlyInstalled
            End Get
            Set(value As Boolean)
                mvarIsNewlyInstalled = value
            End Set
        End Property

        ''' <summary>
        ''' SQLServerName is also what the outer DataPath returns in SQL mode, so it stands in for
        ''' the data folder when IsValidLibraryPaths runs.
        ''' </summary>
        Property SQLServerName As String
            Get
                Return mvarSQLServerName
            End Get
            Set(value As String)
                mvarSQLServerName = value
            End Set
        End Property
        Property SQLUserName As String
            Get
                Return mvarSQLUserName
            End Get
            Set(value As String)
                mvarSQLUserName = value
            End Set
        End Property
        Property SQLPassword As String
            Get
                Return mvarSQLPwd
            End Get
            Set(value As String)
                mvarSQLPwd = value
            End Set
        End Property
        Property SQLSymbolLibrary As String
            Get
                Return mvarSQLSymbolLibraryPath
            End Get
            Set(value As String)
                mvarSQLSymbolLibraryPath = value
            End Set
        End Property
        Property SQLSubSystemLibrary As String
            Get
                Return mvarSQLSubSystemDataPath
            End Get
            Set(value As String)
                mvarSQLSubSystemDataPath = value
            End Set
        End Property
        Property SQLEnableLibraryModification As Boolean
            Get
                Return mvarSQLEnableLibModification
            End Get
            Set(value As Boolean)
                mvarSQLEnableLibModification = value
            End Set
        End Property
        Property SQLUserConfigurable As Boolean
            Get
                Return mvarSQLUserConfigurable
            End Get
            Set(value As Boolean)
                mvarSQLUserConfigurable = value
            End Set
        End Property
        Property SQLComponentData As String
            Get
                Return mvarComponentData
            End Get
            Set(value As String)
                mvarComponentData = value
            End Set
        End Property
        Property SQLGeometryData As String
            Get
                Return mvarGeometryData
            End Get
            Set(value As String)
                mvarGeometryData = value
            End Set
        End Property
        Property SQLHyDrawData As String
            Get
                Return mvarHyDrawData
            End Get
            Set(value As String)
                mvarHyDrawData = value
            End Set
        End Property
        Property SQLInchMDToolsDataBase As String
            Get
                Return mvarInchMDToolsDatabase
            End Get
            Set(value As String)
                mvarInchMDToolsDatabase = value
            End Set
        End Property
        Property SQLMMMDToolsDataBase As String
            Get
                Return mvarMMMDToolsDatabase
            End Get
            Set(value As String)
                mvarMMMDToolsDatabase = value
            End Set
        End Property
        Property SQLCommonMDToolsDataBase As String
            Get
                Return mvarCommonMDToolsDatabase
            End Get
            Set(value As String)
                mvarCommonMDToolsDatabase = value
            End Set
        End Property
#End Region


    End Class

    ''' <summary>
    ''' Reads the unit from the active drawing's settings through ReadDataFromActiveDocument. Any
    ''' unit other than inch maps to kMm. That call can also embed the global settings into a
    ''' drawing that has none yet.
    ''' </summary>
    Public Function GetDrawingUnitLength() As EnumDrawingLengthUnit
        If ReadDataFromActiveDocument().GetUnitLength = Settings.UnitLength.kINCH Then
            GetDrawingUnitLength = EnumDrawingLengthUnit.kInch
        Else
            GetDrawingUnitLength = EnumDrawingLengthUnit.kMm
        End If
    End Function
    ''' <summary>
    ''' Gets the value indicating symbols Limit has been Exceed for IsRelease=Other Than True Version
    ''' </summary>
    Public Function HyDrawEvalVersionSymbolsLimitExceeded(ByVal acDoc) As Boolean
        Dim bolIsRelease As Boolean = IsRelease

        ' The result is False whatever acDoc or IsRelease holds.
        HyDrawEvalVersionSymbolsLimitExceeded = False
    End Function

    Public ReadOnly Property HyDrawPaymentPage As String
        Get
            'bug# 4523
            HyDrawPaymentPage = "http://www.fabrikam.example/HyDrawA500Buy.asp"
        End Get
    End Property

    Public ReadOnly Property EmailAddressProductActivate As String
        Get
            'bug# 3738, 3758, 3791
            EmailAddressProductActivate = "support@fabrikam.example"
        End Get
    End Property
    Public ReadOnly Property LockHyDrawVersion As String
        Get
            LockHyDrawVersion = "CAD 2020"
        End Get
    End Property
    Public ReadOnly Property LockHyDrawFeatureName As String
        Get
            LockHyDrawFeatureName = "HyDrawCAD2019"
        End Get
    End Property
    ''' <summary>
    ''' Every assignment rewrites the whole Config.xml immediately. The same holds for each wrapper
    ''' below that calls SaveConfigFile.
    ''' </summary>
    Public Property LockComputerName As String
        Get
            LockComputerName = PathConfiguration.LockComputerName
        End Get
        Set(value As String)
            PathConfiguration.LockComputerName = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Built from the machine-wide folder directly. No writability probe or per-user fallback
    ''' applies here, unlike LocalSettingsPath.
    ''' </summary>
    Public ReadOnly Property LockLicenseFilePath As String
        Get
            LockLicenseFilePath = GlobalSettingsPath & "\LicCode"
        End Get
    End Property
    ''' <summary>
    ''' Each access goes through LocalSettingsPath. That probes the shared folder by writing a file
    ''' and may copy defaults, so repeated calls repeat that disk work.
    ''' </summary>
    Public ReadOnly Property DispSettingsFile As String
        Get
            Return LocalSettingsPath & "\DisplaySettings.xml"
        End Get
    End Property
    Public ReadOnly Property SearchSettingsFile As String
        Get
            Return LocalSettingsPath & "\SearchSettings.xml"
        End Get
    End Property
    Public ReadOnly Property SearchCriteriaSettingsFile As String
        Get
            Return LocalSettingsPath & "\SearchCriteriaSettings.xml"
        End Get
    End Property
    ''' <summary>
    ''' The machine-wide CommonApplicationData folder with the product's subfolder appended, with no
    ''' trailing backslash. Callers append "\" and a file name.
    ''' </summary>
    Public ReadOnly Property GlobalSettingsPath As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Fabrikam\HyDraw CAD 2020"
        End Get
    End Property
    ''' <summary>
    ''' Runs PermitOnlyMethod. Any exception it raises, including a security exception from a failed
    ''' demand, is shown in a message box instead of reaching the caller.
    ''' </summary>
    Public Shared Sub FileIOPermissionAttributeDemo()
        Try
            PermitOnlyMethod()
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Each declarative PermitOnly limits file access during PermitOnlyMethod and the methods it
    ''' calls to the listed fixed paths: read on the C: root, path discovery, append, write, and
    ''' full access on successively deeper folders.
    ''' </summary>
    <Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.PermitOnly, _
        Read:="C:\")> _
    <Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.PermitOnly, _
        PathDiscovery:="C:\Documents and Settings\All Users")> _
    <Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.PermitOnly, _
        Append:="C:\Documents and Settings\All Users\Application Data")> _
    <Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.PermitOnly, _
        Write:="C:\Documents and Settings\All Users\Application Data\Fabrikam")> _
    <Security.Permissions.FileIOPermission(Security.Permissions.SecurityAction.PermitOnly, _
        All:="C:\Documents and Settings\All Users\Application Data\Fabrikam\HyDraw CAD2020")> _
    Public Shared Sub PermitOnlyMethod()
        ' The message text comes from the localized resource manager by key, with the folder path
        ' appended on its own indented line.
        Dim resString As New VestLocalization.ResManager
        MsgBox(resString.GetString("PermitonlyTheWritePermissionFor") & "  " & vbLf & vbTab & _
            "C:\Documents and Settings\All Users\Application Data\Fabrikam.")

        MsgBox(resString.GetString("PermitonlyTheAllPermissionFor") & "  " & vbLf & vbTab & _
            "C:\Documents and Settings\All Users\Application Data\Fabrikam.")


        ' Called from inside PermitOnlyMethod, so its demands are checked under the restrictions
        ' declared by the attributes above.
        PermitOnlyTestMethod()


    End Sub

    ''' <summary>
    ''' Builds a permission set that starts with no permissions, adds write access to the shared
    ''' folder under CommonApplicationData and demands it. It then adds write access to the C: root
    ''' and demands the combined set. A failure in either demand goes to the outer Catch and is
    ''' reported in a message box.
    ''' </summary>
    Public Shared Sub PermitOnlyTestMethod()
        Try
            Dim fsPermission As Security.PermissionSet
            fsPermission = New Security.PermissionSet(Security.Permissions.PermissionState.None)

            Dim dirShared As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Fabrikam"
            Try
                ' If adding the permission fails, the message is shown and execution still reaches
                ' Demand with whatever the set holds at that point.
                fsPermission.AddPermission(New Security.Permissions.FileIOPermission(Security.Permissions.FileIOPermissionAccess.Write, dirShared))
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try


            fsPermission.Demand()
            Console.WriteLine("Demand succeeded.")
            ' AddPermission merges this with the existing file permission, so the second Demand
            ' checks both paths together.
            fsPermission.AddPermission(New Security.Permissions.FileIOPermission(Security.Permissions.FileIOPermissionAccess.Write, "C:\"))
            fsPermission.Demand()


        Catch exc As Exception
            MsgBox("An exception was thrown because of a write demand: " + exc.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The result is the shared GlobalSettingsPath when a file can be created there. Otherwise it
    ''' is a per-user folder under ApplicationData, which is created if missing and seeded file by
    ''' file. A user copy that already exists is kept, a missing one is copied from the shared
    ''' folder, and failing that the embedded default resource is written. The probe runs on every
    ''' access, and the per-user branch never overwrites files already present, so user edits
    ''' survive, and a later change of UI culture does not replace files seeded earlier.
    ''' </summary>
    Public ReadOnly Property LocalSettingsPath As String
        Get
            'Use the common settings location if it is writable, else copy the settings files to the user's location
            Dim CommonSettingPath As String
            Dim LocalSettingPath As String
            CommonSettingPath = GlobalSettingsPath()

            Try
                ' Opening the writer creates DocSettings.xml, or truncates an existing one to zero
                ' length. That does no harm here, because GetDocSetting always rewrites that file
                ' before reading it.
                Dim FileWriterToCheck As New System.IO.StreamWriter(CommonSettingPath & "\DocSettings.xml") 'DocSettings.xml
                FileWriterToCheck.Close()
                FileWriterToCheck.Dispose()
                LocalSettingsPath = GlobalSettingsPath
            Catch ex As Exception
                ' Reached on any exception from the probe, not only on access denial. For example,
                ' a missing shared folder also lands here.
                LocalSettingPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Fabrikam\HyDraw CAD 2020"
                If Not IO.Directory.Exists(LocalSettingPath) Then IO.Directory.CreateDirectory(LocalSettingPath)

                'Copy Config File From Common To Local
                If Not CopyFileToLocal("Config.xml", LocalSettingPath, CommonSettingPath) Then
                    ' Runs only when the user copy is absent and the shared copy is absent or
                    ' could not be copied. The embedded default takes its place, so Config.xml
                    ' always exists after this branch unless the write itself throws.
                    IO.File.WriteAllText(LocalSettingPath & "\Config.xml", My.Resources.Config)
                End If

                'Copy Lists Setting
                Dim ResString As New VestLocalization.ResManager
                ' Matches the exact culture name "it-IT". Any other culture, including other
                ' Italian variants, gets the default set of resources.
                If ResString.GetCurrentCulture.ToString = "it-IT" Then
                    If Not CopyFileToLocal("HyDrawUnits.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\HyDrawUnits.xml", My.Resources.HyDrawUnits_IT)
                    End If
                    If Not CopyFileToLocal("ListsSettings.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\ListsSettings.xml", My.Resources.ListsSettings_IT)
                    End If
                    'Copy Settings.xml
                    If Not CopyFileToLocal("Settings.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\Settings.xml", My.Resources.Settings_IT)
                    End If
                    'Copy DispSetting.xml
                    If Not CopyFileToLocal("ConnectionLineProperty.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\ConnectionLineProperty.xml", My.Resources.ConnectionLineProperty_IT)
                    End If
                    If Not CopyFileToLocal("DisplaySettings.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\DisplaySettings.xml", My.Resources.DisplaySettings_IT)
                    End If
                    If Not CopyFileToLocal("UnitCategories.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\UnitCategories.xml", My.Resources.UnitCategories_IT)
                    End If


                    If Not CopyFileToLocal("UnitConversion.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\UnitConversion.xml", My.Resources.UnitConversion_IT)
                    End If


                    If Not CopyFileToLocal("Units.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\Units.xml", My.Resources.Units_IT)
                    End If
                    'Language Specific Default Values
                    If Not CopyFileToLocal("SearchCriteriaSettings.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\SearchCriteriaSettings.xml", My.Resources.SearchCriteriaSettings_IT)
                    End If

                Else
                    ' The same nine files as the branch above, seeded from the non-Italian
                    ' embedded defaults.
                    If Not CopyFileToLocal("HyDrawUnits.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\HyDrawUnits.xml", My.Resources.HyDrawUnits)
                    End If
                    If Not CopyFileToLocal("ListsSettings.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\ListsSettings.xml", My.Resources.ListsSettings)
                    End If
                    'Copy Settings.xml
                    If Not CopyFileToLocal("Settings.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\Settings.xml", My.Resources.Settings)
                    End If
                    'Copy DispSetting.xml
                    If Not CopyFileToLocal("ConnectionLineProperty.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\ConnectionLineProperty.xml", My.Resources.ConnectionLineProperty)
                    End If
                    If Not CopyFileToLocal("DisplaySettings.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\DisplaySettings.xml", My.Resources.DisplaySettings)
                    End If
                    If Not CopyFileToLocal("UnitCategories.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\UnitCategories.xml", My.Resources.UnitCategories)
                    End If


                    If Not CopyFileToLocal("UnitConversion.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\UnitConversion.xml", My.Resources.UnitConversion)
                    End If


                    If Not CopyFileToLocal("Units.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\Units.xml", My.Resources.Units)
                    End If
                    'Language Specific Default Values
                    If Not CopyFileToLocal("SearchCriteriaSettings.xml", LocalSettingPath, CommonSettingPath) Then
                        IO.File.WriteAllText(LocalSettingPath & "\SearchCriteriaSettings.xml", My.Resources.SearchCriteriaSettings)
                    End If

                End If


                ' The proxy and online access files have one embedded version, used for every
                ' culture.
                If Not CopyFileToLocal("ProxySettings.dat", LocalSettingPath, CommonSettingPath) Then
                    IO.File.WriteAllText(LocalSettingPath & "\ProxySettings.dat", My.Resources.ProxySettings)
                End If

                If Not CopyFileToLocal("OnlineDataAccessSettings.xml", LocalSettingPath, CommonSettingPath) Then
                    IO.File.WriteAllText(LocalSettingPath & "\OnlineDataAccessSettings.xml", My.Resources.OnlineDataAccessSettings)
                End If

                ' The per-user folder is returned whether or not every copy or write above
                ' succeeded. Individual files may still be missing if an exception stopped this
                ' block early.
                LocalSettingsPath = LocalSettingPath
            End Try
        End Get

    End Property
    ''' <summary>
    ''' Returns True when the user copy already exists or the shared copy was copied. Returns False
    ''' when the shared copy is absent or any IO error occurs, which tells LocalSettingsPath to
    ''' write the embedded default instead. An existing user file is never overwritten. For example,
    ''' with Config.xml only in the shared folder, it is copied and True is returned.
    ''' </summary>
    Private Function CopyFileToLocal(ByVal FileName As String, ByVal LocalPath As String, ByVal CommonPath As String) As Boolean
        Try
            If Not IO.File.Exists(LocalPath & "\" & FileName) Then
                If Not IO.File.Exists(CommonPath & "\" & FileName) Then
                Else
                    IO.File.Copy(CommonPath & "\" & FileName, LocalPath & "\" & FileName)
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Saved immediately like the other persisted flags.
    ''' </summary>
    Public Property IsSettingsMigrated As Boolean
        Get
            IsSettingsMigrated = PathConfiguration.IsSettingsMigrated
        End Get
        Set(value As Boolean)
            PathConfiguration.IsSettingsMigrated = value
            SaveConfigFile()
        End Set
    End Property
    Public ReadOnly Property ListsSettingsFile As String
        Get
            Return LocalSettingsPath & "\ListsSettings.xml"
        End Get
    End Property
    ''' <summary>
    ''' LocalSettingsPath does not seed PortListSettings.xml, so in the per-user folder this file
    ''' exists only if something else has created it.
    ''' </summary>
    Public ReadOnly Property PortsLsitSettingsFile As String
        Get
            Return LocalSettingsPath & "\PortListSettings.xml"
        End Get
    End Property
    ''' <summary>
    ''' The file that ReadConfig, SaveConfigFile and CheckDataWritePermission use when no user path
    ''' is given.
    ''' </summary>
    Public ReadOnly Property ConfigFile As String
        Get
            Return LocalSettingsPath & "\Config.xml"
        End Get

    End Property
    'Property for Settings File Path
    Public ReadOnly Property SettingsFile As String
        Get
            Return LocalSettingsPath & "\Settings.xml"
        End Get
    End Property

    ''' <summary>
    ''' Exposed as String over the Integer setting. Assigning "8085" stores 8085, and text that is
    ''' not a number throws during conversion, before Config.xml is saved.
    ''' </summary>
    Public Property LockServerPort As String
        Get
            LockServerPort = PathConfiguration.LockServerPort
        End Get
        Set(ByVal value As String)
            PathConfiguration.LockServerPort = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Maps the stored integer to a Boolean. "1" gives True, "0" gives False, and any other value
    ''' or a conversion error also gives True, so stand-alone is the fallback.
    ''' </summary>
    Public Property LockIsStandAlone() As Boolean
        Get

            Try

                Dim strIsStandAlone As String = PathConfiguration.LockIsStandAlone
                If Trim(strIsStandAlone) = "1" Then
                    LockIsStandAlone = True
                ElseIf Trim(strIsStandAlone) = "0" Then
                    LockIsStandAlone = False
                Else
                    LockIsStandAlone = True
                End If
            Catch ex As Exception
                LockIsStandAlone = True
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' The string "1" or "0" is converted to the Integer setting on assignment.
            Dim strIsStandAlone As String
            If value = True Then
                strIsStandAlone = "1"
            Else
                strIsStandAlone = "0"
            End If

            PathConfiguration.LockIsStandAlone = strIsStandAlone
            SaveConfigFile()
        End Set
    End Property

    ''' <summary>
    ''' In SQL mode this reads and writes SQLEnableLibraryModification. Otherwise it uses the
    ''' local-data permission flag. The corporate flag is handled only through
    ''' IsCorporateDataPermission.
    ''' </summary>
    Public Property IsLocalDataPermission As Boolean
        Get
            If PathConfiguration.UseSQLLibrary Then
                IsLocalDataPermission = PathConfiguration.SQLEnableLibraryModification
            Else
                IsLocalDataPermission = PathConfiguration.IsLocalDataPermission
            End If
        End Get

        Set(value As Boolean)
            If PathConfiguration.UseSQLLibrary Then
                PathConfiguration.SQLEnableLibraryModification = value
            Else
                PathConfiguration.IsLocalDataPermission = value
            End If
            SaveConfigFile()
        End Set
    End Property
    Public Property IsCorporateDataPermission As Boolean
        Get
            Return PathConfiguration.IsCorporateDataPermission
        End Get

        Set(value As Boolean)
            PathConfiguration.IsCorporateDataPermission = value
            SaveConfigFile()
        End Set
    End Property

    ''' <summary>
    ''' The setter copies the chosen triplet into the active paths. For example, setting False
    ''' copies CorporateDataLibraryPath into DataLibraryPath. Later edits to the local or corporate
    ''' paths do not reach the active paths until this property is assigned again.
    ''' </summary>
    Public Property IsLocalData As Boolean
        Get
            Return PathConfiguration.IsLocalData
        End Get

        Set(value As Boolean)
            PathConfiguration.IsLocalData = value
            If value Then
                ' These copies take snapshot values, so the active paths and the source triplet
                ' can drift apart after a later edit.
                PathConfiguration.DataLibraryPath = PathConfiguration.LocalDataLibraryPath
                PathConfiguration.SymbolLibraryPath = PathConfiguration.LocalSymbolLibraryPath
                PathConfiguration.SubSystemDataPath = PathConfiguration.LocalSubSystemDataPath

            Else
                PathConfiguration.DataLibraryPath = PathConfiguration.CorporateDataLibraryPath
                PathConfiguration.SymbolLibraryPath = PathConfiguration.CorporateSymbolLibraryPath
                PathConfiguration.SubSystemDataPath = PathConfiguration.CorporateSubSystemDataPath
            End If
            SaveConfigFile()
        End Set
    End Property
    Public ReadOnly Property ProductName As String
        Get
            ProductName = "HyDraw CAD 2020"
        End Get
    End Property
    Public ReadOnly Property ProductVersion As String
        Get
            ProductVersion = "CAD 2020 SP2"
        End Get
    End Property
    Public ReadOnly Property ProductBuildVersion As String
        Get
            ProductBuildVersion = "2020.0.2.18"
        End Get
    End Property
    ''' <summary>
    ''' A fixed True. HyDrawEvalVersionSymbolsLimitExceeded reads it.
    ''' </summary>
    Public ReadOnly Property IsRelease As Boolean
        Get
            IsRelease = True
        End Get
    End Property
    Public ReadOnly Property CompanyName As String
        Get
            CompanyName = "Fabrikam, Inc."
        End Get
    End Property
    Public ReadOnly Property CopyRightInfo As String
        Get
            CopyRightInfo = "2020 Fabrikam, Inc."
        End Get
    End Property
    Public ReadOnly Property LibraryName As String
        Get
            LibraryName = "HyDrawData.mdb"
        End Get
    End Property
    Public ReadOnly Property SubsystemDatabaseName() As String
        Get
            Return "MyStacksData.mdb"
        End Get
    End Property
    Public ReadOnly Property UserLibraryData() As String
        Get
            UserLibraryData = "ComponentData.mdb"
        End Get
    End Property
    ''' <summary>
    ''' 22 / 7 is computed as a Double and converted to text, so the property holds about 3.142857
    ''' as a string, not Math.PI.
    ''' </summary>
    Public ReadOnly Property PI() As String
        Get
            PI = 22 / 7
        End Get
    End Property
    ''' <summary>
    ''' Persisted immediately. The MDTools path itself is a separate setting, MDToolLibraryPath.
    ''' </summary>
    Public Property UseMDToolsData() As Boolean
        Get
            UseMDToolsData = PathConfiguration.UseMDToolsData
        End Get
        Set(value As Boolean)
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
    ''' The setter stores the SavePassword encoding and the getter decodes it with ReadPassword, so
    ''' callers always see plain text and Config.xml holds only the binary-digit form.
    ''' </summary>
    Public Property QMPassword() As String
        Get
            Return ReadPassword(PathConfiguration.QMPassword)
        End Get
        Set(ByVal value As String)
            Dim strPassword As String = SavePassword(value)

            PathConfiguration.QMPassword = strPassword
            SaveConfigFile()
        End Set
    End Property
    Public Property MDToolLibraryPath As String
        Get
            Return PathConfiguration.MDToolsLibraryPath
        End Get
        Set(value As String)
            PathConfiguration.MDToolsLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' The getter returns SQLServerName in SQL mode, but the setter always writes the file-based
    ''' DataLibraryPath. In SQL mode, assigning a value is therefore not visible through the getter.
    ''' </summary>
    Public Property DataPath() As String
        Get
            If UseSQLLibrary Then
                Return PathConfiguration.SQLServerName
            Else
                Return PathConfiguration.DataLibraryPath
            End If
        End Get
        Set(ByVal value As String)
            PathConfiguration.DataLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Both the get and the set follow UseSQLLibrary, so in SQL mode they read and write the SQL
    ''' symbol library instead of the file path.
    ''' </summary>
    Public Property SymbolLibraryPath() As String
        Get
            If UseSQLLibrary Then
                Return PathConfiguration.SQLSymbolLibrary
            Else
                Return PathConfiguration.SymbolLibraryPath
            End If
        End Get
        Set(ByVal value As String)
            If UseSQLLibrary Then
                PathConfiguration.SQLSymbolLibrary = value
            Else
                PathConfiguration.SymbolLibraryPath = value
            End If
            SaveConfigFile()
        End Set
    End Property
    Public Property IsNewlyInstalled As Boolean
        Get
            Return PathConfiguration.IsNewlyInstalled
        End Get
        Set(value As Boolean)
            PathConfiguration.IsNewlyInstalled = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Only the SQL check decides the result. The first assignment is replaced by one of the two
    ''' branches below.
    ''' </summary>
    Public Property SubSystemDataPath() As String
        Get
            SubSystemDataPath = PathConfiguration.SubSystemDataPath
            If UseSQLLibrary Then
                SubSystemDataPath = PathConfiguration.SQLSubSystemLibrary
            Else
                SubSystemDataPath = PathConfiguration.SubSystemDataPath
            End If
        End Get
        Set(ByVal value As String)
            If UseSQLLibrary Then
                PathConfiguration.SQLSubSystemLibrary = value
            Else
                PathConfiguration.SubSystemDataPath = value
            End If
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Writes only the local triplet. The active DataLibraryPath changes only when IsLocalData is
    ''' assigned again.
    ''' </summary>
    Public Property LocalDataPath() As String
        Get
            LocalDataPath = PathConfiguration.LocalDataLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalDataLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property PortSymbol As String
        Get
            Return PathConfiguration.PortSymbol
        End Get
        Set(value As String)
            PathConfiguration.PortSymbol = value
            SaveConfigFile()
        End Set
    End Property
    Public Property LocalSymbolLibraryPath() As String
        Get
            LocalSymbolLibraryPath = PathConfiguration.LocalSymbolLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalSymbolLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property LocalSubSystemDataPath() As String
        Get

            LocalSubSystemDataPath = PathConfiguration.LocalSubSystemDataPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalSubSystemDataPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property CorporateDataPath() As String
        Get

            CorporateDataPath = PathConfiguration.CorporateDataLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateDataLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property CorporateSymbolLibraryPath() As String
        Get

            CorporateSymbolLibraryPath = PathConfiguration.CorporateSymbolLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateSymbolLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property CorporateSubSystemDataPath() As String
        Get

            CorporateSubSystemDataPath = PathConfiguration.CorporateSubSystemDataPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateSubSystemDataPath = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Defaults to the trial serial text held in PathConfig until a value is saved.
    ''' </summary>
    Public Property ProductSerialNo As String
        Get

            ProductSerialNo = PathConfiguration.ProductSerialNumber
        End Get
        Set(ByVal value As String)
            PathConfiguration.ProductSerialNumber = value
            SaveConfigFile()
        End Set
    End Property

    Public Property ERPPath As String
        Get
            Return PathConfiguration.ERPPath
        End Get
        Set(value As String)
            PathConfiguration.ERPPath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property ERPOnlinePath As String
        Get
            Return PathConfiguration.ERPOnlinePath
        End Get
        Set(value As String)
            PathConfiguration.ERPOnlinePath = value
            SaveConfigFile()
        End Set
    End Property
    Public Property ERPIsOnline As Boolean
        Get
            Return PathConfiguration.ERPIsOnline
        End Get
        Set(value As Boolean)
            PathConfiguration.ERPIsOnline = value
            SaveConfigFile()
        End Set
    End Property
    Public Property ERPColumnName As String
        Get
            Return PathConfiguration.ERPColumnName
        End Get
        Set(value As String)
            PathConfiguration.ERPColumnName = value
            SaveConfigFile()
        End Set
    End Property
    Public Property ERPSearchUsingModelCode As Boolean
        Get
            Return PathConfiguration.ERPSearchUsingModelCode
        End Get
        Set(value As Boolean)
            PathConfiguration.ERPSearchUsingModelCode = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Checks the data, symbol and subsystem paths in that order and stops at the first failure. In
    ''' file mode all three must be non-empty existing folders, and the data folder must contain
    ''' HyDrawData.mdb. For example, a symbol folder that was deleted makes the result False even
    ''' when the data folder is valid.
    ''' </summary>
    Public Function IsValidLibraryPaths() As Boolean
        'Reads library paths from the XML config file instead of the Registry
        'Note- Only for Drawing template version

        Dim tmpDataPath As String = DataPath
        Dim tmpSymbolLibraryPath As String = SymbolLibraryPath
        Dim tmpSubsystemDataPath As String = SubSystemDataPath

        ' In SQL mode an empty server name returns True here, before the symbol and subsystem
        ' checks run.
        If tmpDataPath Is Nothing OrElse tmpDataPath.Trim = String.Empty Then
            If UseSQLLibrary Then
                Return True
            Else
                Return False
            End If

        End If
        If tmpSymbolLibraryPath Is Nothing OrElse tmpSymbolLibraryPath.Trim = String.Empty Then
            Return False
        End If
        If tmpSubsystemDataPath Is Nothing OrElse tmpSubsystemDataPath.Trim = String.Empty Then
            Return False
        End If
        ''V1.61.4 -04/29/2013 – Adapted the check to accept a “non existent” MyStacksData file
        ''because a new sub-system library may have been installed in a corporate environment.
        If Not IO.Directory.Exists(tmpDataPath) Then
            ' In SQL mode DataPath is the server name, not a folder, so a missing directory is
            ' accepted and the remaining checks are skipped.
            If UseSQLLibrary Then
                Return True
            Else
                Return False
            End If
        End If
        If Not IO.Directory.Exists(tmpSymbolLibraryPath) Then
            Return False
        End If
        If Not IO.Directory.Exists(tmpSubsystemDataPath) Then
            Return False
        End If

        ' The library file name is fixed and matches the LibraryName property.
        If Not IO.File.Exists(tmpDataPath & "\HyDrawData.mdb") Then
            Return False
        End If

        Return True
    End Function

    Public Function IsFileExist(ByVal FilePath As String) As Boolean
        IsFileExist = IO.File.Exists(FilePath)
    End Function


    Public Function IsFolderExist(ByVal folderPath As String) As Boolean
        IsFolderExist = IO.Directory.Exists(folderPath)
    End Function

    ''' <summary>
    ''' Strips trailing backslashes one at a time by recursion. For example, "C:\Data\\" becomes
    ''' "C:\Data\" and then "C:\Data".
    ''' </summary>
    Public Function UnqualifyPath(ByVal strPath As String) As String
        If Right(strPath, 1) = "\" Then
            Dim strNewPath As String
            strNewPath = Left(strPath, Len(strPath) - 1)
            UnqualifyPath = UnqualifyPath(strNewPath)
        Else
            UnqualifyPath = strPath
        End If
    End Function
    ''' <summary>
    ''' Doubles every single quote and wraps the result in single quotes, giving a SQL string
    ''' literal. For example, it's becomes 'it''s'.
    ''' </summary>
    Public Function AddQuotes(ByVal strVal As String) As String
        AddQuotes = "'" + Replace(strVal, "'", "''") + "'"
    End Function
    ''' <summary>
    ''' The user path is used only if it is non-empty and the file exists. SaveConfigFile called
    ''' without an argument writes to ConfigFile, not back to this path.
    ''' </summary>
    Public Sub New(ByVal UserSpecifiedPath As String)
        ReadConfig(UserSpecifiedPath)
    End Sub
    ''' <summary>
    ''' Reads the configuration from ConfigFile, which first resolves LocalSettingsPath.
    ''' </summary>
    Public Sub New()
        ReadConfig("")
    End Sub

    ''' <summary>
    ''' Returns the text after the last backslash. "C:\a\b.txt" gives "b.txt", and a path with no
    ''' backslash is returned whole.
    ''' </summary>
    Public Function GetFileName(ByVal FilePath As String) As String
        Dim strRetFileName As String = String.Empty
        Dim vSplit

        If Trim(FilePath) = "" Then
            GetFileName = ""
        Else
            vSplit = Split(FilePath, "\")
            GetFileName = vSplit(UBound(vSplit))
        End If
    End Function
    ''' <summary>
    ''' Removes whatever GetFileExt reports. "b.tar.gz" gives "b.tar", and "readme" gives "readme".
    ''' </summary>
    Public Function GetFileNameWithOutExt(ByVal FileName As String) As String
        If Trim(FileName) = "" Then
            GetFileNameWithOutExt = ""
        Else

            Dim strFileExtension = GetFileExt(FileName)
            GetFileNameWithOutExt = Left(FileName, Len(FileName) - Len(strFileExtension))

        End If
    End Function
    ''' <summary>
    ''' Rebuilds the path from every segment except the last, keeping a trailing backslash. A file
    ''' named Custom_... is redirected into a Custom folder, as described below.
    ''' </summary>
    Public Function GetFolderPath(ByVal FilePath As String) As String
        Dim strFolderName As String
        If Trim(FilePath) = "" Then
            GetFolderPath = ""
            Exit Function
        End If

        Dim vSplit = Split(FilePath, "\")
        Dim iIndex As Short
        strFolderName = ""
        For iIndex = 0 To UBound(vSplit) - 1
            strFolderName = strFolderName & vSplit(iIndex) & "\"
        Next

        ' Example: "C:\Lib\Pumps\Custom_X.dwg" first gives "C:\Lib\Pumps\". The segment two from
        ' the end is "Lib", not CUSTOM, so "Pumps\" is removed and "Custom\Pumps\" appended,
        ' giving "C:\Lib\Custom\Pumps\".
        If vSplit(vSplit.Length - 1).StartsWith("Custom_") Then
            ' Needs at least three segments when the file name starts with Custom_. A path already
            ' under a Custom folder is returned unchanged.
            If vSplit(vSplit.Length - 3).ToUpper = "CUSTOM" Then
                GetFolderPath = strFolderName
            Else
                ' Replace removes every occurrence of the parent folder name followed by a
                ' backslash, not only the last one.
                strFolderName = strFolderName.Replace(vSplit(vSplit.Length - 2) & "\", "")
                GetFolderPath = strFolderName & "Custom\" & vSplit(vSplit.Length - 2) & "\"
            End If
        Else
            GetFolderPath = strFolderName
        End If

    End Function
    ''' <summary>
    ''' Takes the text after the last dot, prefixed with a dot. "a.b.c" gives ".c", and a name with
    ''' no dot gives "".
    ''' </summary>
    Public Function GetFileExt(ByVal FileName As String) As String
        If Trim(FileName) = "" Then
            GetFileExt = ""
        Else
            Dim vSplit
            vSplit = Split(FileName, ".")
            If UBound(vSplit) > 0 Then
                GetFileExt = "." & vSplit(UBound(vSplit))
            Else
                GetFileExt = ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Turns a database null into an empty string, so record fields can be used directly as text.
    ''' </summary>
    Public Function isNullThenBlank(ByVal strVal) As String
        If IsDBNull(strVal) Then
            isNullThenBlank = ""
        Else
            isNullThenBlank = CStr(strVal)
        End If
    End Function
    ''' <summary>
    ''' Formats with en-US number rules whatever the current culture is. For example, 1.5 gives
    ''' "1.5" even where the culture writes "1,5".
    ''' </summary>
    Public Function ConvertToEnUSLocale(ByVal strVal As Double) As String

        Dim cultureInfo As Globalization.CultureInfo
        cultureInfo = Globalization.CultureInfo.CreateSpecificCulture("en-US")
        Return strVal.ToString(cultureInfo.NumberFormat)

    End Function
    ''' <summary>
    ''' Val reads invariant text and stops at the first character it cannot use, so "1.5" gives 1.5
    ''' and "1,5" gives 1. The value is then formatted in the current culture and parsed back by
    ''' CDbl in the same culture, so the number is returned unchanged.
    ''' </summary>
    Public Function ConvertToCurrentLocale(ByVal strVal As String) As Double
        Dim dblVal As Double

        Dim cultureInfo As Globalization.CultureInfo
        cultureInfo = Globalization.CultureInfo.CurrentCulture
        dblVal = Val(strVal)
        Return CDbl(dblVal.ToString(cultureInfo.NumberFormat))

    End Function
    ''' <summary>
    ''' Uses MdiActiveDocument instead of the document manager's current-document call. When no
    ''' drawing is open the document is Nothing, and ReadData then returns only the global settings.
    ''' </summary>
    Public Function ReadDataFromActiveDocument() As Settings

        'Note- this function must not call C3DApp.DocManager.CurrentDocument

        'Sometimes, Drawing defination object hangs in Caliber.DBX (Even C3DApp.DocManager.CurrentDocument Hangs.)
        'due to autocad locking wntiers or some other reason.

        'If drawing is locked while working from vault, Autocad again not allowing vault to unlock the drawing.
        'so if we are calling function ReadDoc function from caliber.dbx, it calls app.docManager CurrentDocument again.
        'due to that ReadDoc function of Caliber.dbx Hangs and Vault is not able to unlock the file.

        'it seems more safer to call only amdSubSystem.dbx function from this function avoid locking activities.


        Dim docToReadData As Autodesk.AutoCAD.ApplicationServices.Document
        docToReadData = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Dim objSettings As Settings = Nothing

        Try
            objSettings = ReadData(docToReadData)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            ' On any error the message is shown and the global settings are read without a
            ' document, so callers still get a Settings object.
            objSettings = ReadData(Nothing)
        End Try

        Return objSettings

    End Function

    ''' <summary>
    ''' Always starts from the global Settings.xml, or from a new Settings object when that file is
    ''' missing or malformed. ShowDesignNote is forced to True and PortSymbol is taken from
    ''' Config.xml. With a document, the settings stored in the drawing are returned, except for the
    ''' fields that always follow the global file. A drawing with no stored settings is given the
    ''' global ones.
    ''' </summary>
    Public Shared Function ReadData(ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document) As Settings
        'Reading From Setting xml
        Dim objSearchSetting As Settings = Nothing
        Dim objSettings As Settings = Nothing

        ' A fresh instance rereads Config.xml, and SettingsFile runs the LocalSettingsPath probe,
        ' so every call touches the disk.
        Dim _util As New CUtility
        Dim x As XmlSerializer = New XmlSerializer(GetType(Settings))
        Dim myFilePath As String = _util.SettingsFile
        Try
            Using SR As StreamReader = New StreamReader(myFilePath)
                objSettings = CType(x.Deserialize(SR), Settings)
                SR.Close()
            End Using
            x = Nothing
        Catch ex As Exception
            ' A default object keeps the rest of the method working when the file cannot be read.
            objSettings = New Settings
        End Try
        'Always omit the actual "ShowDeisgnNotation" value from "Settings Doc" and set it as True. BugNo. 3523

        objSettings.ShowDesignNote = True

        ' PortSymbol lives in Config.xml, so it overrides whatever Settings.xml holds.
        objSettings.PortSymbol = _util.PortSymbol


        If Doc Is Nothing Then
            Dim strTBP As String
            Try
                strTBP = objSettings.TitleBlockPath
            Catch ex As Exception

            End Try

            Return objSettings

        Else
            Try
                ' Returns Nothing when the drawing has no HyDrawSettings xrecord or its XML cannot
                ' be deserialized.
                objSearchSetting = CUtility.GetDocSetting(Doc)
            Catch ex As Exception

            End Try
            If objSearchSetting Is Nothing Then
                'Document is being Created and Drwaing Template default Setting are loaded to settings
                Try
                    ' First use of this drawing: the global settings are embedded and the solenoid
                    ' label layers are set from the naming style. Errors are ignored, so the
                    ' global settings are still returned.
                    CUtility.SaveDocSetting(objSettings, Doc)
                    SetSolenoidLayerVisibility(objSettings, Doc)
                Catch ex As Exception

                End Try
                Return objSettings
            Else
                'Document is opend and loaded Settings of Drawing file

                With objSearchSetting
                    ' These fields always follow the global file, even for an existing drawing.
                    ' Every other field keeps the value stored in the drawing.
                    .PropertyManagerLoadAtStartup = objSettings.PropertyManagerLoadAtStartup
                    .ExplorerLoadAtStartup = objSettings.ExplorerLoadAtStartup
                    .IsManualConnection = objSettings.IsManualConnection
                    .GaugePortType = objSettings.GaugePortType
                    .GaugePortSize = objSettings.GaugePortSize
                    .GaugePortPrefix = objSettings.GaugePortPrefix
                    .GaugeOpenPortShapeName = objSettings.GaugeOpenPortShapeName
                    .GaugeClosePortShapeName = objSettings.GaugeClosePortShapeName
                    .PortDistanceIN = objSettings.PortDistanceIN
                    .ConnectionDistanceIN = objSettings.ConnectionDistanceIN
                    .PortDistanceMM = objSettings.PortDistanceMM
                    .ConnectionDistanceMM = objSettings.ConnectionDistanceMM
                    .TitleBlockName = objSettings.TitleBlockName
                    .TitleBlockPath = objSettings.TitleBlockPath
                    .TitleBoderName = objSettings.TitleBoderName
                    .TitleInchSize = objSettings.TitleInchSize
                    .TitleMMSize = objSettings.TitleMMSize
                    .OrificeDiscShapeName = objSettings.OrificeDiscShapeName
                    .OrificePortDiscShapeName = objSettings.OrificePortDiscShapeName

                End With
                Try
                    ' Done after the overlay so the drawing copy also reports the PortSymbol from
                    ' Config.xml.
                    objSearchSetting.PortSymbol = _util.PortSymbol
                Catch ex As Exception

                End Try

                Return objSearchSetting
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes the global Settings.xml, copies PortSymbol into Config.xml through the PortSymbol
    ''' setter, and then embeds the same settings in the drawing when one is given.
    ''' </summary>
    Public Shared Sub SaveData(ByVal obj As Settings, ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document)
        '' To save Solenoid Menu option for IsTextInRedLayer and ShowDesignNotation to save in Global Setting File and not to save in Drawing Setting xDoc File. 
        Dim _util As New CUtility
        Dim x As XmlSerializer = New XmlSerializer(GetType(Settings))
        Dim myFilePath As String = _util.SettingsFile
        ' Opening the writer this way replaces the existing global settings file.
        Dim SW As StreamWriter = New StreamWriter(myFilePath)

        x.Serialize(SW, obj)
        SW.Close()
        x = Nothing
        SW = Nothing
        'Config.xml Need TO Change For PortSymbol 
        _util.PortSymbol = obj.PortSymbol
        'Updated Setting File TO Doc
        If Not Doc Is Nothing Then
            ' SaveDocSetting reads the bytes of the settings file, so it must run after the file
            ' above has been written and closed. The drawing then holds exactly what was just
            ' saved.
            CUtility.SaveDocSetting(obj, Doc)
        End If
    End Sub

    ''' <summary>
    ''' Reads Config.xml from disk instead of using the in-memory PathConfiguration. In SQL mode the
    ''' SQL modification flag decides, with local data the local permission decides, and otherwise
    ''' the corporate permission decides. Any read failure leaves the answer False. When LoadSetting
    ''' is True, the denial message is not shown.
    ''' </summary>
    Public Function CheckDataWritePermission(Optional ByVal LoadSetting As Boolean = False) As Boolean
        Dim bolPermission As Boolean = False
        Try
            Dim objConfig As New PathConfig
            Dim x As XmlSerializer = New XmlSerializer(GetType(PathConfig))
            Dim SR As StreamReader
            Try
                ' Because the file is read fresh, SQL settings changed in memory through setters
                ' that do not call SaveConfigFile are not seen here.
                SR = New StreamReader(ConfigFile)
                objConfig = CType(x.Deserialize(SR), PathConfig)
                SR.Close()
                If objConfig.UseSQLLibrary Then
                    bolPermission = objConfig.SQLEnableLibraryModification
                ElseIf objConfig.IsLocalData Then
                    bolPermission = objConfig.IsLocalDataPermission
                Else
                    bolPermission = objConfig.IsCorporateDataPermission
                End If
            Catch
            End Try
            x = Nothing
            SR = Nothing
        Catch
        End Try

        ' The result is False both for an explicit denial and for an unreadable config file.
        If Not bolPermission Then
            If Not LoadSetting Then
                Dim resString As New VestLocalization.ResManager
                MsgBox(resString.GetString("YouDoNotHavePermissionToModifyTheLibrary") & Environment.NewLine & resString.GetString("SelectEnableLibraryModificationInTheHydrawOptionsAndTryAgain"), MsgBoxStyle.Exclamation, "HyDraw CAD")
                resString = Nothing
            End If
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' With NEMA naming the US label layer is shown and the EU one hidden. Every other style shows
    ''' the EU layer and hides the US one.
    ''' </summary>
    Private Shared Sub SetSolenoidLayerVisibility(ByVal AppSetting As Settings, ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document)
        If AppSetting.SolinoidNamingStyle = Settings.EnumSolinoidNamingStyle.kNEMA Then
            ChangeSolinoidLayer("ISO_TEX_DES_EU", False, Doc)
            ChangeSolinoidLayer("ISO_TEX_DES_US", True, Doc)
        Else
            ChangeSolinoidLayer("ISO_TEX_DES_EU", True, Doc)
            ChangeSolinoidLayer("ISO_TEX_DES_US", False, Doc)
        End If
    End Sub
    ''' <summary>
    ''' Locks the document, then sets the layer's IsOff flag, creating the layer when no layer of
    ''' that name exists. Any exception aborts the transaction, so either the whole change is
    ''' committed or none of it.
    ''' </summary>
    Private Shared Sub ChangeSolinoidLayer(ByVal LayerName As String, IsVisible As Boolean, Doc As Autodesk.AutoCAD.ApplicationServices.Document)
        Using docLock As DocumentLock = Doc.LockDocument
            Dim tr As OpenCloseTransaction = Doc.Database.TransactionManager.StartOpenCloseTransaction()
            Try
                Dim blnIsLayerExist As Boolean = False
                Dim layTab As LayerTable = tr.GetObject(Doc.Database.LayerTableId, OpenMode.ForRead)
                Dim layrcd As LayerTableRecord

                For Each lyrId As ObjectId In layTab
                    layrcd = DirectCast(tr.GetObject(lyrId, OpenMode.ForRead), LayerTableRecord)
                    If layrcd.Name = LayerName Then
                        blnIsLayerExist = True
                        ' The record is opened for read while the table is scanned and upgraded
                        ' only for the matching layer, then downgraded again.
                        layrcd.UpgradeOpen()
                        layrcd.IsOff = Not IsVisible
                        layrcd.DowngradeOpen()
                        Exit For
                    End If
                Next
                If blnIsLayerExist = False Then


                    ' The table must be open for write to add a record. New layers are yellow with
                    ' a 0.25 mm lineweight.
                    layTab.UpgradeOpen()
                    layrcd = New LayerTableRecord()
                    layrcd.Name = LayerName
                    ''Color of all layers - Yellow
                    layrcd.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Yellow)
                    layrcd.LineWeight = LineWeight.LineWeight025
                    layrcd.IsOff = Not IsVisible
                    layTab.Add(layrcd)
                    ' Registering the new record with the transaction lets Commit keep it, and
                    ' lets Abort discard it.
                    tr.AddNewlyCreatedDBObject(layrcd, True)
                    layTab.DowngradeOpen()
                End If
                tr.Commit()


            Catch ex As Exception
                tr.Abort()
            Finally
                tr.Dispose()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Wraps the text in asterisks and writes each character code as its last eight binary digits.
    ''' For example, "ab" becomes "*ab*", which gives 32 digits, and "*" (code 42) becomes
    ''' "00101010". If an error occurs, the result is Nothing.
    ''' </summary>
    Private Function SavePassword(ByVal pws As String) As String
        Dim slongText As String = "*" & pws & "*"
        Dim strCode As String

        Try
            For i As Integer = 0 To slongText.Length - 1
                Dim strCode1 As String
                strCode1 = LongToBinary(Asc(slongText.Substring(i, 1)), True)
                strCode &= strCode1.Substring(strCode1.Length - 8)
            Next

            SavePassword = strCode
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Turns each group of eight digits back into a character and returns the text between the
    ''' first and second asterisk. If that fails, the result is Nothing.
    ''' </summary>
    Private Function ReadPassword(ByVal pws As String) As String
        Try
            ReadPassword = ConvertBinaryToHex(pws).Split(CType("*", Char()))(1)
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' ProxySettings.dat holds "auth;proxy;digits": two numeric flags, where 0 means False and
    ''' anything else True, followed by the binary-digit text of "host;port;user;password*". Any
    ''' missing file, bad number or short field list returns False and leaves the ByRef values
    ''' partly or wholly unset.
    ''' </summary>
    Public Function ReadProxySettings(ByRef host As String, ByRef port As String, ByRef username As String, ByRef password As String, ByRef IsProxyConnection As Boolean, ByRef IsAuthRequired As Boolean) As Boolean

        Dim strProxySettingPath As String

        strProxySettingPath = LocalSettingsPath & "\ProxySettings.dat"
        Try
            Dim objStreamReader As New StreamReader(strProxySettingPath)

            Dim strSettings As String = objStreamReader.ReadToEnd()
            Dim strArray() As String

            objStreamReader.Close()
            strArray = strSettings.Split(CType(";", Char()))

            ' CDbl accepts "0" or "1" and throws on text that is not a number, which makes the
            ' method return False.
            If CDbl(strArray(0)) = 0 Then
                IsAuthRequired = False
            Else
                IsAuthRequired = True
            End If
            If CDbl(strArray(1)) = 0 Then
                IsProxyConnection = False
            Else
                IsProxyConnection = True
            End If

            ' The limit of four parts keeps every semicolon after the user name inside the
            ' password.
            strArray = ConvertBinaryToHex(strArray(2)).Split(CType(";", Char()), 4)

            host = strArray(0)
            port = strArray(1)
            username = strArray(2)
            ' Cutting at the last asterisk drops the terminator that SaveConnectionSettings
            ' appends, and keeps any asterisks inside the password.
            password = strArray(3).Substring(0, strArray(3).LastIndexOf("*"c))

            ReadProxySettings = True
        Catch ex As Exception
            ReadProxySettings = False
        End Try

    End Function
    ''' <summary>
    ''' Writes the file that ReadProxySettings expects. Each flag becomes 1 or 0, and the joined
    ''' host, port, user and password text is encoded eight binary digits per character. It returns
    ''' False only when writing the file fails.
    ''' </summary>
    Public Function SaveConnectionSettings(ByVal IsAuTh As Boolean, ByVal IsProxy As Boolean, ByVal Host As String, _
                                           ByVal Port As String, ByVal UserName As String, ByVal Password As String)

        Dim strProxySettingPath As String

        strProxySettingPath = LocalSettingsPath & "\ProxySettings.dat"
        Dim prevContent As String = String.Empty
        If IsAuTh = True Then
            prevContent = prevContent & 1 & ";"
        Else : prevContent = prevContent & 0 & ";"
        End If

        If IsProxy = True Then
            prevContent = prevContent & 1 & ";"
        Else : prevContent = prevContent & 0 & ";"
        End If

        ' The trailing asterisk marks the end of the password for ReadProxySettings.
        Dim slongText As String = Host & ";" & Port & ";" & UserName & ";" & Password & "*"
        Dim strCodetext As String = String.Empty

        For i As Integer = 0 To slongText.Length - 1
            Dim strCode1 As String
            strCode1 = LongToBinary(Asc(slongText.Substring(i, 1)), True)
            strCodetext &= strCode1.Substring(strCode1.Length - 8)
        Next

        prevContent = prevContent & strCodetext
        Try
            Using outputFile As New StreamWriter(strProxySettingPath, False)
                ' WriteLine plus vbNewLine leaves trailing line breaks. The reader still works
                ' because ConvertBinaryToHex trims the text before decoding.
                outputFile.WriteLine(prevContent & vbNewLine)
                outputFile.Close()
            End Using
        Catch
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Decodes each full group of eight binary digits into one character with Chr. A trailing group
    ''' shorter than eight is ignored. For example, "0010101001" gives "*", and the final "01" is
    ''' dropped.
    ''' </summary>
    Private Function ConvertBinaryToHex(ByVal Str As String) As String
        Dim strTmp As String = String.Empty
        Str = Str.Trim()
        Try
            For i As Integer = 0 To Str.Length - 1 Step +8
                If Str.Length - i >= 8 Then
                    Dim newstring As String = ""
                    newstring = Str.Substring(i, 8)
                    Dim myval As Long = BinaryToLong(newstring)
                    strTmp &= Chr(myval)
                End If


            Next
        Catch
            Return strTmp
        End Try
        Return strTmp
    End Function
    ''' <summary>
    ''' Formats the value as 16 hex digits and expands each digit into four bits, most significant
    ''' first, giving 64 digits. With separate_bytes those become eight groups of eight joined by
    ''' spaces, 71 characters in all. For example, 42 gives hex 2A and ends with "00101010". Callers
    ''' keep only the last eight characters.
    ''' </summary>
    Private Function LongToBinary(ByVal long_value As Long, Optional ByVal separate_bytes As Boolean = True) As String
        Dim result As String
        ' Convert to Hex and add leading 0s.
        result = long_value.ToString("X")
        result = result.PadLeft(16, "0")

        ' Create the binary equivalent.
        Dim bin_string As String = ""
        For i As Integer = 0 To 15
            ' Get the next bit from the current digit.
            Dim digitVal As Integer = _
                Integer.Parse(result.Substring(i, 1), _
                    System.Globalization.NumberStyles.HexNumber)
            Dim test_bit As Integer = &H8
            Dim bit_string As String = ""
            For b As Integer = 0 To 3
                If (digitVal And test_bit) <> 0 Then
                    bit_string &= "1"
                Else
                    bit_string &= "0"
                End If
                test_bit \= 2
            Next b

            bin_string &= bit_string
        Next i
        ' Groups the 64 digits into bytes and removes the final space added by the loop.
        If separate_bytes = True Then
            Dim str1 As String = ""
            For i As Integer = 0 To bin_string.Length - 8 Step +8
                str1 = str1 & bin_string.Substring(i, 8) & " "
            Next i
            bin_string = str1.Substring(0, str1.Length - 1)
        End If

        ' Return the result.
        Return bin_string
    End Function

    ' Convert a binary string into a Long.
    Private Function BinaryToLong(ByVal binary_value As String) As Long
        ' Remove spaces.
        binary_value = binary_value.Trim().ToUpper()

        ' Accepts an optional &B prefix and embedded spaces, then pads on the left to 64 digits,
        ' so short input such as "00101010" is read as the low byte.
        If binary_value.StartsWith("&B") Then _
                binary_value = binary_value.Substring(2)
        binary_value = binary_value.Replace(" ", "")

        ' Pad on the left with 0s to make 64 binary digits.
        binary_value = binary_value.PadLeft(64, "0")

        ' Parse the binary number from left to right.
        Dim hex_string As String = ""
        ' Reads each four-digit group from its rightmost bit, with weights 1, 2, 4 and 8. For
        ' example, "1010" gives 10, hex A. The 16 hex digits are then parsed as a Long, so
        ' "00101010" gives 42.
        For i As Integer = 0 To 15
            Dim test_bit As Integer = 1
            Dim value As Integer = 0
            For b As Integer = 3 To 0 Step -1
                If binary_value.Substring((i * 4) + b, 1).Equals("1") Then
                    value += test_bit
                End If
                test_bit *= 2
            Next b
            hex_string = hex_string & value.ToString("X")
        Next i

        ' Return the result.
        Return Int64.Parse(hex_string, Globalization.NumberStyles.HexNumber)
    End Function
    ''' <summary>
    ''' Reads the HyDrawSettings xrecord text, writes it to DocSettings.xml in the settings folder
    ''' and deserializes the Settings object from that file. It returns Nothing when the drawing has
    ''' no stored settings or when any step fails.
    ''' </summary>
    Private Shared Function GetDocSetting(ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document) As Settings
        Try
            Dim FileContent As String = String.Empty
            Dim objSearchSetting As Settings = Nothing

            Dim _util As New CUtility
            Dim DocSettingFile As String = _util.LocalSettingsPath & "\DocSettings.xml"

            FileContent = ReadSettings(Doc, "HyDrawSettings")
            If FileContent.Trim() IsNot String.Empty Then 'Checked for End Condition
                Dim fileName As String = DocSettingFile

                ' The staging file is shared by every drawing and overwritten on each call.
                Dim str As New StreamWriter(fileName)
                str.Write(FileContent)
                str.Close()

                Dim reader As New StreamReader(fileName)
                Dim x As XmlSerializer = New XmlSerializer(GetType(Settings))

                Try
                    objSearchSetting = CType(x.Deserialize(reader), Settings)
                Catch ex As Exception
                End Try

                reader.Close()
                x = Nothing
                reader = Nothing

            End If
            Return objSearchSetting
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Looks in the extension dictionary of the drawing's named objects dictionary. It returns ""
    ''' when that dictionary does not exist, when the entry is missing, or on any error.
    ''' </summary>
    Private Shared Function ReadSettings(ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal XRecordName As String) As String
        Dim FilePath As String = String.Empty
        Dim myTrans = Doc.Database.TransactionManager.StartOpenCloseTransaction
        Try
            Dim myNamedDB As ObjectId = CType(myTrans.GetObject(Doc.Database.NamedObjectsDictionaryId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.DBDictionary).ExtensionDictionary
            If Not myNamedDB.IsNull Then
                FilePath = (ReadDictionary(myTrans.GetObject(myNamedDB, OpenMode.ForRead), XRecordName))
            End If
            myTrans.Commit()
        Catch ex As System.Exception
            myTrans.Abort()
        Finally
            myTrans.Dispose()
        End Try
        Return FilePath
    End Function

    ''' <summary>
    ''' GetAt throws when the name is absent. The exception is caught, so a missing entry comes back
    ''' as "".
    ''' </summary>
    Public Shared Function ReadDictionary(ByVal DictionaryIn As DBDictionary, ByVal XRecordName As String) As String
        Dim city As String = String.Empty
        Dim tr = DictionaryIn.Database.TransactionManager.StartOpenCloseTransaction()
        Try
            Dim myXrecord As Xrecord = tr.GetObject(DictionaryIn.GetAt(XRecordName), OpenMode.ForRead)
            city = GetStrFromBuffer(myXrecord.Data, XRecordName)
            tr.Commit()
        Catch ex As System.Exception
        Finally
            tr.Dispose()
        End Try
        Return city
    End Function

    ''' <summary>
    ''' Embeds the current global Settings.xml in the drawing. PushDbmod and PopDbmod restore the
    ''' drawing's modified flag, so storing settings alone does not make AutoCAD treat the drawing
    ''' as changed.
    ''' </summary>
    Private Shared Sub SaveDocSetting(ByVal obj As Settings, ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document)
        Doc.PushDbmod()
        Try
            Dim _util As New CUtility

            Dim myFilePath As String = _util.SettingsFile

            Dim myfile As New System.IO.FileInfo(myFilePath)
            Dim myResBuffer As ResultBuffer
            ' Buffer layout: code 1 holds the file name, 102 "{" opens, 310 entries carry the file
            ' bytes, and 102 "}" closes. GetStrFromBuffer relies on the braces to know which 310
            ' entries to join.
            myResBuffer = New ResultBuffer(New TypedValue(1, myfile.Name))

            myResBuffer.Add(New TypedValue(102, "{"))
            Dim myBinReader As BinaryReader = New BinaryReader(myfile.Open(FileMode.Open))
            Try
                Dim myLine As Byte()
                ' Chunks are at most 127 bytes each. For example, a 300-byte file gives chunks of
                ' 127, 127 and 46 bytes, and the loop ends when ReadBytes returns an empty array.
                myLine = myBinReader.ReadBytes(127)
                While myLine.Length > 0
                    myResBuffer.Add(New TypedValue(310, myLine))
                    myLine = myBinReader.ReadBytes(127)
                End While
            Finally
                myBinReader.Close()
            End Try

            myResBuffer.Add(New TypedValue(102, "}"))
            ' The document is locked only around the dictionary write, and the Finally releases
            ' the lock even if the write throws.
            Dim lDocLock As DocumentLock = Doc.LockDocument
            Try
                AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HyDrawSettings", myResBuffer)
            Finally
                lDocLock.Dispose()
            End Try
        Finally
            Doc.PopDbmod()
        End Try
    End Sub

    ''' <summary>
    ''' Stores EntryData as an xrecord named EntryName in the object's extension dictionary, inside
    ''' its own open-close transaction. Any error aborts that transaction without telling the
    ''' caller.
    ''' </summary>
    Public Shared Sub AddToExtDictionary(ByVal EntityID As ObjectId, ByVal EntryName As String, _
                                             ByVal EntryData As ResultBuffer)
        Dim tr = EntityID.Database.TransactionManager.StartOpenCloseTransaction()
        Try
            Dim obj As DBObject = tr.GetObject(EntityID, OpenMode.ForWrite)
            Dim myXrecord As New Xrecord
            myXrecord.Data = EntryData
            Try
                ' Errors here are ignored, so an extension dictionary that already exists is
                ' reused.
                obj.CreateExtensionDictionary()
            Catch
            End Try
            Dim myDict As DBDictionary = tr.GetObject(obj.ExtensionDictionary, OpenMode.ForWrite)
            ' SetAt replaces any earlier entry with the same name, so each save keeps one current
            ' value per key.
            myDict.SetAt(EntryName, myXrecord)
            tr.AddNewlyCreatedDBObject(myXrecord, True)
            tr.Commit()
        Catch ex As System.Exception
            tr.Abort()
        Finally
            tr.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' The entry name decides how the buffer is read. Single-value entries return a code 1 string,
    ''' while HyDrawSettings and ComponentCodeItemID join the 310 byte chunks between the braces and
    ''' decode them as UTF-8. For the joined entries, a leading "???" is removed when the text does
    ''' not start with an XML declaration.
    ''' </summary>
    Private Shared Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer, ByVal XRecordName As String) As String
        Dim myArray As Byte()
        Dim BytesArray As Byte()
        Dim myCount As Integer
        Dim myIndex As Integer = 1
        Dim myMaxIndex As Integer
        Dim strDrive As String = String.Empty
        Dim startAddingBuffer As Boolean

        For Each item As TypedValue In myResBuffer

            ' A prefix test, so "ItemID" followed by a medium code also lands here. The first code
            ' 1 value is returned.
            If XRecordName.StartsWith("ItemID", StringComparison.Ordinal) Then
                If item.TypeCode = 1 Then
                    strDrive = item.Value.ToString
                    Exit For
                End If
            ElseIf XRecordName = "ISOPrefix" Then
                If item.TypeCode = 1 Then
                    strDrive = item.Value.ToString
                    Exit For
                End If
            ElseIf XRecordName = "HoseID" Then
                If item.TypeCode = 1 Then
                    strDrive = item.Value.ToString
                    Exit For
                End If
            ElseIf XRecordName = "HyDrawSettings" Then
                ' Chunks are collected only after "{" and collection stops at "}". The code 1 file
                ' name entry before the braces is ignored.
                If item.TypeCode = 102 Then
                    Select Case item.Value
                        Case "{"
                            startAddingBuffer = True
                        Case "}"
                            Exit For
                    End Select
                End If

                If startAddingBuffer And item.TypeCode = 310 Then

                    myArray = item.Value
                    ' The first chunk starts at offset 0, and each later chunk starts at the
                    ' current length. For example, chunks of 127 and 46 bytes give one array of
                    ' 173 bytes.
                    If myIndex = 1 Then
                        myCount = 0
                        myIndex = 2
                    Else
                        myCount = BytesArray.Length
                        myIndex = myIndex + 1
                    End If

                    myMaxIndex = myCount + myArray.Length - 1
                    ReDim Preserve BytesArray(myMaxIndex)

                    myArray.CopyTo(BytesArray, myCount)

                End If

            ElseIf XRecordName = "ComponentCodeItemID" Then
                ' Same brace and chunk handling as HyDrawSettings, for the component counter XML.
                If item.TypeCode = 102 Then
                    Select Case item.Value
                        Case "{"
                            startAddingBuffer = True
                        Case "}"
                            Exit For
                    End Select
                End If

                If startAddingBuffer And item.TypeCode = 310 Then

                    myArray = item.Value
                    If myIndex = 1 Then
                        myCount = 0
                        myIndex = 2
                    Else
                        myCount = BytesArray.Length
                        myIndex = myIndex + 1
                    End If

                    myMaxIndex = myCount + myArray.Length - 1
                    ReDim Preserve BytesArray(myMaxIndex)

                    myArray.CopyTo(BytesArray, myCount)

                End If
            ElseIf XRecordName = "ISOItemIDString" Then

                ' There is no Exit For here, so if several code 1 values exist the last one wins.
                If item.TypeCode = 1 Then
                    strDrive = item.Value.ToString
                End If
            End If
        Next

        ' BytesArray stays Nothing for single-value entries, so their string is returned as read.
        If Not IsNothing(BytesArray) Then
            strDrive = ByteArrayToStr(BytesArray)
        End If
        Try
            ' Leading "???" is removed only when the text does not already begin with "<?".
            If XRecordName = "HyDrawSettings" Then
                If Not strDrive.StartsWith("<?") Then
                    'BugNo.221- Discard the first three invalid characters of the doc settings Xdata
                    If strDrive.StartsWith("???") Then
                        strDrive = strDrive.Remove(0, 3)
                    End If
                End If
            End If
            If XRecordName = "ComponentCodeItemID" Then
                If Not strDrive.StartsWith("<?") Then
                    If strDrive.StartsWith("???") Then
                        strDrive = strDrive.Remove(0, 3)
                    End If
                End If
            End If
        Catch ex As System.Exception
        End Try
        Return strDrive
    End Function

    Public Shared Sub Log(ByVal str As String)
    End Sub

    ''' <summary>
    ''' Decodes with UTF-8, matching the UTF-8 encoding used when the component XML is chunked.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes As Byte()) As String
        Return New System.Text.UTF8Encoding().GetString(dBytes)

    End Function
    ''' <summary>
    ''' Stores the latest item ID as the plain "ItemID" entry. AddToExtDictionary runs its own
    ''' transaction, so the outer transaction here only wraps that call.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsed(ByVal LastItemIDUsed As String, ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document)

        Dim _myTrans As Transaction = Doc.Database.TransactionManager.StartTransaction()
        Try
            Dim myResBuffer As ResultBuffer
            myResBuffer = New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            Dim lDocLock As DocumentLock = Doc.LockDocument

            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ItemID", myResBuffer)
            lDocLock.Dispose()

            _myTrans.Commit()
        Catch ex As System.Exception
            _myTrans.Abort()
        Finally
            _myTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Also writes the ID into the ITEM# attribute of the given block reference. The document is
    ''' locked before the work and the lock is released in Finally, and the attribute change is
    ''' committed with the outer transaction.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsed(ByVal oEntityId As ObjectId, ByVal LastItemIDUsed As String, ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document)
        Dim _myTrans As Transaction = oEntityId.Database.TransactionManager.StartTransaction()
        Dim Lock As DocumentLock = Doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim myResBuffer As ResultBuffer
        Dim attCol As AttributeCollection
        Dim objAttRef As AttributeReference
        Try
            myResBuffer = New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ItemID", myResBuffer)
            Dim blkref As BlockReference = _myTrans.GetObject(oEntityId, OpenMode.ForRead)
            attCol = blkref.AttributeCollection
            For Each objObjectId As ObjectId In attCol

                objAttRef = _myTrans.GetObject(objObjectId, OpenMode.ForWrite)
                ' Only the first attribute tagged ITEM# is updated, and the tag comparison is
                ' exact.
                If objAttRef.Tag = "ITEM#" Then
                    objAttRef.TextString = LastItemIDUsed
                    objAttRef.Dispose()
                    Exit For
                End If
            Next
            _myTrans.Commit()
        Catch ex As System.Exception
            _myTrans.Abort()
        Finally
            Lock.Dispose()
            _myTrans.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Reads the ISOItemIDString entry, whose last code 1 value is returned.
    ''' </summary>
    Public Shared Function GetItemIDStringForISOStyle(ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal XRecordName As String) As String
        Dim ISOStr As String = String.Empty

        ISOStr = ReadSettings(Doc, "ISOItemIDString")
        Return ISOStr
    End Function
    ''' <summary>
    ''' Errors are swallowed, so a failed save leaves the earlier value in place without notice.
    ''' </summary>
    Public Shared Sub SaveItemIDStringForISOStyle(ByVal ISOStr As String, ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document)

        Try
            Dim myResBuffer As ResultBuffer
            myResBuffer = New ResultBuffer(New TypedValue(1, ISOStr))

            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ISOItemIDString", myResBuffer)
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds an entity xdata buffer: 1001 holds the application name, followed by 1004 binary
    ''' chunks of at most 127 UTF-8 bytes. For example, 300 bytes give chunks of 127, 127 and 46,
    ''' and an empty string gives only the application name.
    ''' </summary>
    Public Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer

        Dim RsB As New ResultBuffer
        RsB.Add(New TypedValue(1001, AppName))

        Dim myUTF As New System.Text.UTF8Encoding
        Dim strBytes As Byte()
        Dim tmpByteArray(126) As Byte
        Dim ByteWaste As Integer = 0
        strBytes = myUTF.GetBytes(Str)
        For i As Integer = 0 To (((strBytes.Length - 1) / 127))
            ' Full 127-byte chunks are taken while more than 127 bytes remain. The remainder goes
            ' into a smaller array below, and extra loop passes add nothing once ByteWaste passes
            ' the end.
            If ByteWaste < (strBytes.Length - 127) Then
                System.Array.Copy(strBytes, ByteWaste, tmpByteArray, 0, 127)
                RsB.Add(New TypedValue(1004, tmpByteArray))
                ByteWaste = ByteWaste + 127
            Else
                If ByteWaste < strBytes.Length Then
                    Dim lenDiff As Integer = strBytes.Length - ByteWaste
                    ReDim tmpByteArray((lenDiff - 1))
                    Array.Copy(strBytes, ByteWaste, tmpByteArray, 0, lenDiff)
                    RsB.Add(New TypedValue(1004, tmpByteArray))
                    ByteWaste = ByteWaste + 127
                End If
            End If
        Next

        Return RsB
    End Function
    ''' <summary>
    ''' Same as SaveLastItemIDUsed with an entity, but the counter key is "ItemID" plus the medium
    ''' code. For example, code X gives "ItemIDX", so each medium code counts separately.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsedWithMediumCode(ByVal oEntityId As ObjectId, ByVal LastItemIDUsed As String, ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal mediumCode As String)
        Dim _myTrans As Transaction = oEntityId.Database.TransactionManager.StartTransaction()
        Dim Lock As DocumentLock = Doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim myResBuffer As ResultBuffer
        Dim attCol As AttributeCollection
        Dim objAttRef As AttributeReference
        Try
            myResBuffer = New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ItemID" + mediumCode, myResBuffer)
            Dim blkref As BlockReference = _myTrans.GetObject(oEntityId, OpenMode.ForRead)
            attCol = blkref.AttributeCollection
            For Each objObjectId As ObjectId In attCol

                objAttRef = _myTrans.GetObject(objObjectId, OpenMode.ForWrite)
                If objAttRef.Tag = "ITEM#" Then
                    objAttRef.TextString = LastItemIDUsed
                    objAttRef.Dispose()
                    Exit For
                End If
            Next
            _myTrans.Commit()
        Catch ex As System.Exception
            _myTrans.Abort()
        Finally
            Lock.Dispose()
            _myTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Stores the per-medium-code counter without touching any block attribute.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsedWithMediumCode(ByVal LastItemIDUsed As String, ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal mediumCode As String)

        Dim _myTrans As Transaction = Doc.Database.TransactionManager.StartTransaction()
        Try
            Dim myResBuffer As ResultBuffer
            myResBuffer = New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            Dim lDocLock As DocumentLock = Doc.LockDocument

            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ItemID" + mediumCode, myResBuffer)
            lDocLock.Dispose()

            _myTrans.Commit()
        Catch ex As System.Exception
            _myTrans.Abort()
        Finally
            _myTrans.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Keeps one XML element per component type and code under a ComponentTypes root, stored in the
    ''' ComponentCodeItemID xrecord. For example, type "Check Valve", code C1 and ID 7 give
    ''' &lt;CheckValve ComponentCode = "C1" LastUsedID = "7"&gt;&lt;/CheckValve&gt;. A matching
    ''' element has its LastUsedID replaced, and otherwise the element is appended.
    ''' </summary>
    Public Shared Sub SaveLastComponentCodeItemIDUsed(ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal componentType As String, ByVal ComponentCode As String, ByVal itemID As String)
        Dim _isComponentFound As Boolean = False
        Dim _newComponentType As String
        ' Spaces are removed and characters not allowed in XML names are escaped, so the type can
        ' serve as an element name. GetLastComponentCodeID applies the same conversion before it
        ' compares.
        componentType = XmlConvert.EncodeLocalName(componentType.Replace(" ", ""))
        _newComponentType = "<" & componentType

        _newComponentType = _newComponentType & " ComponentCode = " & Chr(34) & System.Security.SecurityElement.Escape(ComponentCode) & Chr(34)
        _newComponentType = _newComponentType & " LastUsedID = " & Chr(34) & itemID & Chr(34)
        _newComponentType = _newComponentType & "></"
        _newComponentType = _newComponentType & componentType & ">"

        Dim _xmlDoc As String = String.Empty
        Dim _lastIDUsed As String = ReadSettings(Doc, "ComponentCodeItemID")
        Dim _doc As New XmlDocument()

        Try
            ' With no stored XML, a new document with just this element is created.
            If _lastIDUsed = String.Empty Then
                _xmlDoc = "<ComponentTypes>" & _newComponentType & "</ComponentTypes>"
                _doc.LoadXml(_xmlDoc)
            Else
                _doc.LoadXml(_lastIDUsed)
                If _doc.ChildNodes.Count > 0 Then
                    For i As Integer = 0 To _doc.ChildNodes.Item(0).ChildNodes.Count - 1
                        If _doc.ChildNodes.Item(0).ChildNodes.Item(i).Name = componentType Then
                            ' A match needs both the element name and the exact ComponentCode
                            ' attribute text.
                            If _doc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes.GetNamedItem("ComponentCode").InnerText = ComponentCode Then
                                _doc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes.GetNamedItem("LastUsedID").InnerText = itemID
                                _isComponentFound = True
                                Exit For
                            End If
                        End If
                    Next
                End If

                If _isComponentFound = False Then
                    Dim docFrag As XmlDocumentFragment = _doc.CreateDocumentFragment()
                    docFrag.InnerXml = _newComponentType
                    _doc.ChildNodes.Item(0).AppendChild(docFrag)
                End If
            End If

            ' Any parse or save error is swallowed, so the stored counters stay as they were.
            SaveComponentCodeItemID(Doc, _doc.InnerXml)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Chunks the XML as UTF-8 into 310 entries between 102 braces, after a code 1 name, which is
    ''' the layout GetStrFromBuffer joins for ComponentCodeItemID. PushDbmod and PopDbmod keep the
    ''' drawing's modified flag as it was.
    ''' </summary>
    Public Shared Sub SaveComponentCodeItemID(ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal ComponentItemIDXML As String)

        Dim componentCodeItemIDResultBuffer As New ResultBuffer
        componentCodeItemIDResultBuffer.Add(New TypedValue(1, "ComponentCodeItemID"))

        Dim myUTF As New System.Text.UTF8Encoding
        Dim strBytes As Byte()
        Dim tmpByteArray(126) As Byte
        Dim ByteWaste As Integer = 0
        strBytes = myUTF.GetBytes(ComponentItemIDXML)
        Try
            Doc.PushDbmod()

            componentCodeItemIDResultBuffer.Add(New TypedValue(102, "{"))

            For i As Integer = 0 To (((strBytes.Length - 1) / 127))
                If ByteWaste < (strBytes.Length - 127) Then
                    System.Array.Copy(strBytes, ByteWaste, tmpByteArray, 0, 127)
                    componentCodeItemIDResultBuffer.Add(New TypedValue(310, tmpByteArray))
                    ByteWaste = ByteWaste + 127
                Else
                    If ByteWaste < strBytes.Length Then
                        Dim lenDiff As Integer = strBytes.Length - ByteWaste
                        ReDim tmpByteArray((lenDiff - 1))
                        Array.Copy(strBytes, ByteWaste, tmpByteArray, 0, lenDiff)
                        componentCodeItemIDResultBuffer.Add(New TypedValue(310, tmpByteArray))
                        ByteWaste = ByteWaste + 127
                    End If
                End If
            Next

            componentCodeItemIDResultBuffer.Add(New TypedValue(102, "}"))

            Dim activeDocLock As DocumentLock = Doc.LockDocument
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ComponentCodeItemID", componentCodeItemIDResultBuffer)
            activeDocLock.Dispose()

            Doc.PopDbmod()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the LastUsedID for the matching type and code. It returns "" when the XML does not
    ''' parse or no element matches. The type is converted the same way as when saving.
    ''' </summary>
    Public Shared Function GetLastComponentCodeID(ByVal ComponentsItemIDXdata As String, ByVal componentType As String, ByVal ComponentCode As String)

        Dim _doc As New XmlDocument
        componentType = XmlConvert.EncodeLocalName(componentType.Replace(" ", ""))
        Try
            _doc.LoadXml(ComponentsItemIDXdata)
        Catch ex As Exception
            Return String.Empty
        End Try

        If _doc.ChildNodes.Count > 0 Then
            For i As Integer = 0 To _doc.ChildNodes.Item(0).ChildNodes.Count - 1
                If _doc.ChildNodes.Item(0).ChildNodes.Item(i).Name = componentType Then
                    If _doc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes.GetNamedItem("ComponentCode").InnerText = ComponentCode Then
                        Return _doc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes.GetNamedItem("LastUsedID").InnerText
                    End If
                End If
            Next
        End If

        Return String.Empty
    End Function


    ''' <summary>
    ''' Returns "1" when the drawing has no component XML or no entry for this type and code.
    ''' Otherwise it returns the stored ID advanced by GetNewItemID. The new ID is not saved here.
    ''' </summary>
    Public Shared Function GetNewItemIDComponentCode(ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal componentType As String, ByVal ComponentCode As String) As String

        Dim _lastItemID As String = String.Empty
        Dim _currentID As String = String.Empty
        _currentID = ReadSettings(Doc, "ComponentCodeItemID")

        If _currentID.Trim = String.Empty Then
            Return 1
        Else
            _lastItemID = GetLastComponentCodeID(_currentID, componentType, ComponentCode)
            If _lastItemID.Trim() = String.Empty Then
                Return 1
            Else
                Return GetNewItemID(_lastItemID)
            End If
        End If


    End Function

    ''' <summary>
    ''' Like GetNewItemID for a document, but it reads the counter for the given medium code.
    ''' </summary>
    Public Shared Function GetNewItemIDMediumCode(ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal MediumCode As String) As String

        Dim _currentID As String = String.Empty
        _currentID = ReadSettings(Doc, "ItemID" + MediumCode)

        If _currentID.Trim = String.Empty Then
            Return 1
        Else
            Return GetNewItemID(_currentID)

        End If
    End Function
    ''' <summary>
    ''' Reads the plain ItemID counter and returns its successor, or "1" when none is stored.
    ''' Nothing is saved here.
    ''' </summary>
    Public Shared Function GetNewItemID(ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document) As String
        Dim _currentID As String = String.Empty
        _currentID = ReadSettings(Doc, "ItemID")

        If _currentID.Trim = String.Empty Then
            Return 1
        Else
            Return GetNewItemID(_currentID)

        End If
    End Function

    ''' <summary>
    ''' Advances an ID. A plain integer adds one, so "007" gives "8". Otherwise the text is split at
    ''' its trailing number. A non-negative number is increased, so "A12" gives "A13", and a
    ''' negative number is decreased, so "P-3" gives "P-4". A trailing letter steps to the next
    ''' letter with carry, so "B" gives "C", "Z" gives "AA", "AZ" gives "BA" and "z" gives "aa".
    ''' </summary>
    Public Shared Function GetNewItemID(ByVal CurrentID As String) As String
        Dim strItemID As String = CurrentID
        Dim newItemID As Integer = 0
        If strItemID.Trim = String.Empty Then Return 1
        If Integer.TryParse(strItemID, newItemID) Then
            newItemID = newItemID + 1
            GetNewItemID = newItemID.ToString
        Else
            Dim SecondPart As String = String.Empty
            Dim FisrtPart As String = String.Empty
            If strItemID.Length > 1 Then
                SplitText(strItemID, FisrtPart, SecondPart)
            Else
                ' A single character that is not a number is treated as the letter part with no
                ' prefix.
                SecondPart = strItemID
                FisrtPart = String.Empty
            End If
            Dim StrChar As Integer
            If Integer.TryParse(SecondPart, StrChar) Then
                'If second part is a Integer (minus no also)
                If StrChar < 0 Then
                    StrChar = StrChar - 1
                    GetNewItemID = FisrtPart & StrChar.ToString
                Else
                    StrChar = StrChar + 1
                    GetNewItemID = FisrtPart & StrChar.ToString
                End If
            Else
                'If second part is Alphabet
                StrChar = Convert.ToInt32(Convert.ToChar(SecondPart))

                If Char.ToUpper(SecondPart, New Globalization.CultureInfo("en-US")).ToString = "Z" Then

                    ' Subtracting 25 wraps Z (90) to A (65) and z (122) to a (97). The prefix is
                    ' then advanced, or started as "A" or "a" when there is none.
                    StrChar = StrChar - 25
                    If FisrtPart = String.Empty Then
                        If StrChar = 65 Then ' Then its Capital A
                            FisrtPart = "A"

                        ElseIf StrChar = 97 Then ' Then its Small a
                            FisrtPart = "a"
                        End If
                    Else
                        FisrtPart = ChangeFirstPart(FisrtPart)
                    End If
                    GetNewItemID = FisrtPart & Convert.ToChar(StrChar)

                Else
                    StrChar = StrChar + 1
                    GetNewItemID = FisrtPart & Convert.ToChar(StrChar)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Increments the last letter of the prefix with carry and keeps case. "AB" gives "AC", "AZ"
    ''' gives "BA", and "Z" alone gives "AA". An empty prefix is returned unchanged.
    ''' </summary>
    Private Shared Function ChangeFirstPart(ByVal FPart As String) As String
        If FPart.Trim() = String.Empty Then
            Return FPart
        Else
            Dim LastChar As String = FPart.Substring(FPart.Length - 1)
            FPart = FPart.Remove(FPart.Length - 1)
            Dim StrChar As Integer = Convert.ToInt32(Convert.ToChar(LastChar))
            If StrChar > 64 And StrChar < 90 Then
                Return FPart & Convert.ToChar(StrChar + 1)
            ElseIf StrChar = 90 Then
                If FPart = String.Empty Then
                    Return "AA"
                Else
                    Return ChangeFirstPart(FPart) & "A"
                End If
            ElseIf StrChar > 96 And StrChar < 122 Then
                Return FPart & Convert.ToChar(StrChar + 1)
            ElseIf StrChar = 122 Then
                If FPart = String.Empty Then
                    Return "aa"
                Else
                    Return ChangeFirstPart(FPart) & "a"
                End If
            End If
        End If
        Return FPart
    End Function
    ''' <summary>
    ''' Grows the suffix one character at a time while it still parses as an Integer, then returns
    ''' the longest numeric suffix and the text before it. For example, "A12" gives "A" and "12".
    ''' When the last character is not numeric, the second part is that character.
    ''' </summary>
    Public Shared Sub SplitText(ByVal TextToSplit As String, ByRef FisrtPart As String, ByRef Secondpart As String)
        Dim TextLen As Integer = TextToSplit.Length
        Dim StrParse As Integer
        For i As Integer = 1 To TextLen
            Secondpart = TextToSplit.Substring(TextLen - i)
            FisrtPart = TextToSplit.Substring(0, TextLen - i)
            If Integer.TryParse(Secondpart, StrParse) Then
                Continue For
            Else
                If i > 1 Then
                    Secondpart = TextToSplit.Substring(TextLen - (i - 1))
                    FisrtPart = TextToSplit.Substring(0, TextLen - (i - 1))
                    Exit Sub
                Else
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stores the ISO prefix as the ISOPrefix entry, which GetStrFromBuffer reads as its first code
    ''' 1 value.
    ''' </summary>
    Public Shared Sub SaveISOPrefix(ByVal LastItemIDUsed As String, ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document)

        Dim _myTrans As Transaction = Doc.Database.TransactionManager.StartTransaction()
        Try
            Dim myResBuffer As ResultBuffer
            myResBuffer = New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            Dim lDocLock As DocumentLock = Doc.LockDocument

            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ISOPrefix", myResBuffer)
            lDocLock.Dispose()

            _myTrans.Commit()
        Catch ex As System.Exception
            _myTrans.Abort()
        Finally
            _myTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Stores the hose counter under its own HoseID key, separate from the item counters.
    ''' </summary>
    Public Shared Sub SaveLastHoseIDUsed(ByVal LastItemIDUsed As String, ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document)

        Dim _myTrans As Transaction = Doc.Database.TransactionManager.StartTransaction()
        Try
            Dim myResBuffer As ResultBuffer
            myResBuffer = New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            Dim lDocLock As DocumentLock = Doc.LockDocument

            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HoseID", myResBuffer)
            lDocLock.Dispose()

            _myTrans.Commit()
        Catch ex As System.Exception
            _myTrans.Abort()
        Finally
            _myTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Like the entity overload of SaveLastItemIDUsed, but it saves the HoseID key while writing
    ''' the same ITEM# attribute.
    ''' </summary>
    Public Shared Sub SaveLastHoseIDUsed(ByVal oEntityId As ObjectId, ByVal LastItemIDUsed As String, ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document)
        Dim _myTrans As Transaction = oEntityId.Database.TransactionManager.StartTransaction()
        Dim Lock As DocumentLock = Doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim myResBuffer As ResultBuffer
        Dim attCol As AttributeCollection
        Dim objAttRef As AttributeReference
        Try
            myResBuffer = New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HoseID", myResBuffer)
            Dim blkref As BlockReference = _myTrans.GetObject(oEntityId, OpenMode.ForRead)
            attCol = blkref.AttributeCollection
            For Each objObjectId As ObjectId In attCol

                objAttRef = _myTrans.GetObject(objObjectId, OpenMode.ForWrite)
                If objAttRef.Tag = "ITEM#" Then
                    objAttRef.TextString = LastItemIDUsed
                    objAttRef.Dispose()
                    Exit For
                End If
            Next
            _myTrans.Commit()
        Catch ex As System.Exception
            _myTrans.Abort()
        Finally
            Lock.Dispose()
            _myTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns "1" when no hose ID is stored. Otherwise it returns the stored value advanced by
    ''' GetNewItemID.
    ''' </summary>
    Public Shared Function GetNewHoseID(ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document) As String
        Dim _currentID As String = String.Empty
        _currentID = ReadSettings(Doc, "HoseID")

        If _currentID.Trim = String.Empty Then
            Return 1
        Else
            Return GetNewItemID(_currentID)

        End If
    End Function
    ''' <summary>
    ''' Returns "" when the drawing has no ISOPrefix entry.
    ''' </summary>
    Public Shared Function GetISOPrefix(ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document) As String
        Dim ISOPrefix As String = String.Empty

        ISOPrefix = ReadSettings(Doc, "ISOPrefix")

        Return ISOPrefix
    End Function
    ''' <summary>
    ''' Compares against the localized display names, so the text must come from the same resource
    ''' strings in the current culture. Unmatched text gives kNone.
    ''' </summary>
    Public Shared Function GetBalloonTypeIndex(ByVal BalloonTypeString As String) As Settings.EnumBalloonType
        Dim ISOTypeRes As New VestLocalization.ResManager

        Dim fm As String = BalloonTypeString

        If fm = ISOTypeRes.GetString("None") Then

            Return Settings.EnumBalloonType.kNone

        ElseIf fm = ISOTypeRes.GetString("Circle") Then

            Return Settings.EnumBalloonType.kCircle

        ElseIf fm = ISOTypeRes.GetString("Oval") Then

            Return Settings.EnumBalloonType.kOval

        ElseIf fm = ISOTypeRes.GetString("Rectangle") Then

            Return Settings.EnumBalloonType.kRectangle

        ElseIf fm = ISOTypeRes.GetString("RoundedRectangle") Then

            Return Settings.EnumBalloonType.kRoundedRectangle

        ElseIf fm = ISOTypeRes.GetString("Hexagon") Then

            Return Settings.EnumBalloonType.kHexagon
        End If

        Return Settings.EnumBalloonType.kNone
    End Function
    ''' <summary>
    ''' Uses the user path only when it is non-empty and the file exists, and otherwise uses
    ''' ConfigFile. A file that does not deserialize resets to defaults. If the file cannot be
    ''' opened, the default object assigned first is kept.
    ''' </summary>
    Private Sub ReadConfig(Optional ByVal UserSpecifiedPath As String = "")
        Try
            PathConfiguration = New PathConfig
            Dim x As XmlSerializer = New XmlSerializer(GetType(PathConfig))
            Dim myFilePath As String
            Dim SR As StreamReader


            If UserSpecifiedPath <> String.Empty And IsFileExist(UserSpecifiedPath) Then
                SR = New StreamReader(UserSpecifiedPath)
            Else
                myFilePath = ConfigFile
                SR = New StreamReader(myFilePath)
            End If
            Try
                PathConfiguration = CType(x.Deserialize(SR), PathConfig)
                SR.Close()

            Catch ex As Exception
                ' The reader is closed on the failure path as well, so the file is not held open
                ' after a bad read.
                SR.Close()
                PathConfiguration = New PathConfig
            End Try

            x = Nothing
            SR = Nothing

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each unit text starts with a space so it can be appended straight after a number. For
    ''' example, "12.5" followed by the pressure unit gives "12.5 psi" in imperial or "12.5 bar"
    ''' otherwise.
    ''' </summary>
    Public Shared Function GetFlowUnit(ByVal DrawingUnit As Settings.EnumUnitType) As String
        If DrawingUnit = Settings.EnumUnitType.kImperial Then
            Return " gpm"
        Else
            Return " lpm"
        End If
    End Function

    ''' <summary>
    ''' Imperial gives feet per second, and every other unit type gives metres per second.
    ''' </summary>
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

    ''' <summary>
    ''' Imperial gives inches, and every other unit type gives millimetres.
    ''' </summary>
    Public Shared Function GetLengthUnit(ByVal DrawingUnit As Settings.EnumUnitType) As String

        If DrawingUnit = Settings.EnumUnitType.kImperial Then
            Return " in"
        Else
            Return " mm"
        End If

    End Function

    ''' <summary>
    ''' Serializes the whole PathConfiguration, either to the given path, whose parent folder must
    ''' already exist, or to ConfigFile. Errors are shown in a message box and not rethrown, so
    ''' callers cannot tell whether the save succeeded.
    ''' </summary>
    Public Sub SaveConfigFile(Optional ByVal UserSpecifiedPath As String = "")
        Dim resString As New VestLocalization.ResManager

        Dim SW As StreamWriter
        Try
            If UserSpecifiedPath <> String.Empty Then
                If IsFolderExist(IO.Directory.GetParent(UserSpecifiedPath).FullName) Then
                    SW = New StreamWriter(UserSpecifiedPath)
                Else
                    ' Raised on purpose so a missing parent folder produces the same message-box
                    ' report as other write errors.
                    Throw New DirectoryNotFoundException(IO.Directory.GetParent(UserSpecifiedPath).FullName)
                End If
            Else

                Dim myFilePath As String
                myFilePath = ConfigFile
                SW = New StreamWriter(myFilePath)
            End If

            Dim x As XmlSerializer = New XmlSerializer(GetType(PathConfig))
            x.Serialize(SW, PathConfiguration)
            SW.Close()
            SW = Nothing

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "HyDraw CAD")

        End Try

    End Sub
    ''' <summary>
    ''' Acts only when a single screen is present and only on the horizontal position. For example,
    ''' on a 1920-pixel screen a form 800 wide at X 1500 overflows, so it moves to X 560 and is
    ''' centred vertically.
    ''' </summary>
    Public Shared Sub GetFormLocationAsPerScreen(ByVal OForm As Windows.Forms.Form)
        Dim tmpLocation As System.Drawing.Point = OForm.Location
        If System.Windows.Forms.Screen.AllScreens.Length = 1 Then
            If tmpLocation.X > Windows.Forms.Screen.PrimaryScreen.Bounds.Width Or _
                tmpLocation.X < 0 Or tmpLocation.X + OForm.Width > Windows.Forms.Screen.PrimaryScreen.Bounds.Width Then
                Dim dX, dY As Integer

                dX = (Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 2) - (OForm.Width / 2)
                dY = (Windows.Forms.Screen.PrimaryScreen.Bounds.Height / 2) - (OForm.Height / 2)

                OForm.StartPosition = Windows.Forms.FormStartPosition.Manual
                OForm.Left = dX
                OForm.Top = dY
            End If
        End If
    End Sub
    ''' <summary>
    ''' This setter and the SQL setters below it, down to SQLUserConfigurable, change only the
    ''' in-memory configuration. They reach Config.xml only when a later setter calls
    ''' SaveConfigFile.
    ''' </summary>
    Property UseMDToolsSQLLibrary As Boolean
        Get
            Return PathConfiguration.UseMDToolsSQLLibrary
        End Get
        Set(value As Boolean)
            PathConfiguration.UseMDToolsSQLLibrary = value
        End Set
    End Property
    Property UseSQLLibrary As Boolean
        Get
            Return PathConfiguration.UseSQLLibrary
        End Get
        Set(value As Boolean)
            PathConfiguration.UseSQLLibrary = value
        End Set
    End Property

    Property SQLServerName As String
        Get
            Return PathConfiguration.SQLServerName
        End Get
        Set(value As String)
            PathConfiguration.SQLServerName = value
        End Set
    End Property
    Property SQLUserName As String
        Get
            Return PathConfiguration.SQLUserName
        End Get
        Set(value As String)
            PathConfiguration.SQLUserName = value
        End Set
    End Property
    Property SQLPassword As String
        Get
            Return PathConfiguration.SQLPassword
        End Get
        Set(value As String)
            PathConfiguration.SQLPassword = value
        End Set
    End Property
    Property SQLSymbolLibrary As String
        Get
            Return PathConfiguration.SQLSymbolLibrary
        End Get
        Set(value As String)
            PathConfiguration.SQLSymbolLibrary = value
        End Set
    End Property
    Property SQLSubSystemLibrary As String
        Get
            Return PathConfiguration.SQLSubSystemLibrary
        End Get
        Set(value As String)
            PathConfiguration.SQLSubSystemLibrary = value
        End Set
    End Property
    Property SQLEnableLibraryModification As Boolean
        Get
            Return PathConfiguration.SQLEnableLibraryModification
        End Get
        Set(value As Boolean)
            PathConfiguration.SQLEnableLibraryModification = value
        End Set
    End Property
    Property SQLUserConfigurable As Boolean
        Get
            Return PathConfiguration.SQLUserConfigurable
        End Get
        Set(value As Boolean)
            PathConfiguration.SQLUserConfigurable = value
        End Set
    End Property
    Property SQLComponentData As String
        Get
            Return PathConfiguration.SQLComponentData
        End Get
        Set(value As String)
            PathConfiguration.SQLComponentData = value
        End Set
    End Property
    Property SQLGeometryData As String
        Get
            Return PathConfiguration.SQLGeometryData
        End Get
        Set(value As String)
            PathConfiguration.SQLGeometryData = value
        End Set
    End Property
    Property SQLHyDrawData As String
        Get
            Return PathConfiguration.SQLHyDrawData
        End Get
        Set(value As String)
            PathConfiguration.SQLHyDrawData = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the SQL properties above, the three database-name setters save Config.xml
    ''' immediately, which also writes any pending in-memory SQL changes.
    ''' </summary>
    Property SQLInchMDToolDatabase As String
        Get
            Return PathConfiguration.SQLInchMDToolsDataBase
        End Get
        Set(value As String)
            PathConfiguration.SQLInchMDToolsDataBase = value
            SaveConfigFile()
        End Set
    End Property
    Property SQLMMMDToolDatabase As String
        Get
            Return PathConfiguration.SQLMMMDToolsDataBase
        End Get
        Set(value As String)
            PathConfiguration.SQLMMMDToolsDataBase = value
            SaveConfigFile()
        End Set
    End Property
    Property SQLCommonMDToolDatabase As String
        Get
            Return PathConfiguration.SQLCommonMDToolsDataBase
        End Get
        Set(value As String)
            PathConfiguration.SQLCommonMDToolsDataBase = value
            SaveConfigFile()
        End Set
    End Property

End Class
