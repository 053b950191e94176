' Central utility class for an AutoCAD add-in, exposed to COM. Each instance loads a PathConfig
' from Config.xml in its constructor, exposes it through properties whose setters rewrite the
' whole file at once, and resolves where settings files live: the common application-data folder,
' or a per-user folder seeded with copies or embedded defaults. Shared methods read and write the
' Settings object as XML and mirror it into the drawing as an xrecord of binary chunks on the
' named objects dictionary's extension dictionary. Item and hose counters are kept in that same
' dictionary, alongside path and string helpers, unit labels and a bit-string encoding for stored
' credentials.
Imports System.IO
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Globalization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports VestLocalization

''' <summary>
''' The three GUID constants below give the class, its interface and its event interface their COM
''' identity. Changing any of them makes previously registered COM clients see a different
''' component.
''' </summary>
<ComClass(CUtility.ClassId, CUtility.InterfaceId, CUtility.EventsId)> _
Public Class CUtility

#Region "COM GUIDs"
    Public Const ClassId As String = "0FB1D618-B2D5-4DEC-A75E-F035DD314097"
    Public Const InterfaceId As String = "D185BC95-908D-45AD-9EEF-ECA9CCA31441"
    Public Const EventsId As String = "6C3439A6-C85D-48CA-BACA-3AD3956D9E9C"
#End Region

    Private mvarApplicationType As String
    Private mvarLockLicenseFileName As String
    Private mvarLockIsStandAlone As String
    Private mvarLockLicenseFilePath As String
    Private mvarLockComputerName As String
    Private mvarLockHyDrawFeatureName As String
    Private mvarLockHyDrawVersion As String
    Private mvarEmailAddressProductActivate As String
    Private mvarHyDrawPaymentPage As String

#Region "Enumerations"
    ''' <summary>
    ''' Length unit of the drawing. The values start at 1, so a zero or default value is not a
    ''' member of the enumeration.
    ''' </summary>
    Public Enum EnumDrawingLengthUnit
        kInch = 1
        kMm = 2
    End Enum
    ''' <summary>
    ''' Rereads the settings of the active document on every call rather than caching them, so the
    ''' answer follows the drawing that is active at that moment. Any unit other than kINCH,
    ''' including one added later, maps to kMm.
    ''' </summary>
    Public Function GetDrawingUnitLength() As EnumDrawingLengthUnit
        Dim AppSettings As Settings
        AppSettings = ReadDataFromActiveDocument()
        Dim drawingUnit As EnumDrawingLengthUnit
        If AppSettings.GetUnitLength = Settings.UnitLength.kINCH Then
            drawingUnit = EnumDrawingLengthUnit.kInch
        Else
            drawingUnit = EnumDrawingLengthUnit.kMm
        End If

        Return drawingUnit
    End Function
#End Region

    Private Const TotalSymbolsAllowedIndemo = 10
    Private Const TotalComponentsAllowedIndemo = 5

    Public Function HyDrawEvalVersionSymbolsLimitExceeded(ByVal acDoc As Object) As Boolean
        Return (IsRelease() = True And False)
    End Function
#Region "Licensing"
    Public ReadOnly Property HyDrawPaymentPage() As String
        Get
            Return "http://www.sample-vendor.example/HyDrawA500Buy.asp"
        End Get
    End Property
    Public ReadOnly Property EmailAddressProductActivate() As String
        Get
            Return "Support@sample-vendor.example"
        End Get
    End Property
    Public ReadOnly Property LockHyDrawVersion() As String
        Get
            Return "CAD900"
        End Get
    End Property
    Public ReadOnly Property LockHyDrawFeatureName() As String
        Get
            Return "LanneTo"
        End Get
    End Property
    ''' <summary>
    ''' Typical pass-through property: the value lives in the in-memory PathConfiguration, and the
    ''' setter calls SaveConfigFile. Every assignment therefore rewrites the whole Config.xml, and
    ''' setting several properties in a row writes the file once per property.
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
    ''' Built on GlobalSettingsPath rather than LocalSettingsPath, so it always points into the
    ''' common application-data folder, even when the per-user fallback is in use for the other
    ''' settings files.
    ''' </summary>
    Public ReadOnly Property LockLicenseFilePath() As String
        Get
            Return GlobalSettingsPath & "\LicCode"
        End Get
    End Property

    ''' <summary>
    ''' Goes through LocalSettingsPath, so each read repeats that property's write probe and may
    ''' return either the common folder or the per-user folder.
    ''' </summary>
    Public ReadOnly Property DispSettingsFile() As String
        Get
            Return LocalSettingsPath() + "\DisplaySettings.xml"
        End Get
    End Property

    ''' <summary>
    ''' Combines the machine-wide CommonApplicationData folder with a fixed vendor and product
    ''' subfolder. The folder is not created here; LocalSettingsPath finds out whether it exists and
    ''' is writable.
    ''' </summary>
    Public ReadOnly Property GlobalSettingsPath() As String
        Get
            Dim folder As String = System.Environment.GetFolderPath( _
                Environment.SpecialFolder.CommonApplicationData)
            Return folder & "\SampleVendor\HyDraw CAD900"
        End Get
    End Property
    ''' <summary>
    ''' Runs the permission demonstration below and shows any exception it lets escape in a message
    ''' box instead of rethrowing it.
    ''' </summary>
    Public Shared Sub FileIOPermissionAttributeDemo()

        Try
            PermitOnlyMethod()
        Catch securityExc As Exception
            MsgBox(securityExc.Message.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' These FileIOPermission attributes apply PermitOnly to this method's stack frame, so file
    ''' demands that pass through it succeed only for the listed fixed paths and access kinds: All
    ''' on the product folder, Write on its parent, Append higher up, path discovery and read on the
    ''' drive root.
    ''' </summary>
    <Security.Permissions.FileIOPermissionAttribute(Security.Permissions.SecurityAction.PermitOnly, All:="C:\Documents and Settings\All Users\Application Data\SampleVendor\HyDraw CAD900")> _
    <Security.Permissions.FileIOPermissionAttribute(Security.Permissions.SecurityAction.PermitOnly, Write:="C:\Documents and Settings\All Users\Application Data\SampleVendor")> _
    <Security.Permissions.FileIOPermissionAttribute(Security.Permissions.SecurityAction.PermitOnly, Append:="C:\Documents and Settings\All Users\Application Data")> _
    <Security.Permissions.FileIOPermissionAttribute(Security.Permissions.SecurityAction.PermitOnly, PathDiscovery:="C:\Documents and Settings\All Users")> _
    <Security.Permissions.FileIOPermissionAttribute(Security.Permissions.SecurityAction.PermitOnly, Read:="C:\")> _
    Public Shared Sub PermitOnlyMethod()
        ' Shows two localized notices, each followed by a fixed folder path, and then runs the
        ' demand test while this method's PermitOnly restriction is on the stack.
        Dim RM As New ResManager
        MsgBox(RM.GetString("PermitonlyTheWritePermissionFor") + "  " + ControlChars.Lf + ControlChars.Tab + "C:\Documents and Settings\All Users\Application Data\SampleVendor.", MsgBoxStyle.OkOnly, )
        MsgBox(RM.GetString("PermitonlyTheAllPermissionFor") + "  " + ControlChars.Lf + ControlChars.Tab + "C:\Documents and Settings\All Users\Application Data\SampleVendor.", MsgBoxStyle.OkOnly, )
        PermitOnlyTestMethod()
        RM = Nothing
    End Sub

    ''' <summary>
    ''' Builds a permission set that starts with no permissions and adds Write on the vendor folder
    ''' under common application data. It demands that set, then adds Write on the drive root and
    ''' demands again. Each Demand checks every caller's frame, so if a caller's PermitOnly does not
    ''' cover a path, Demand throws and the outer catch reports the message.
    ''' </summary>
    Public Shared Sub PermitOnlyTestMethod()
        Dim permSet As Security.PermissionSet
        Dim specificPath1 As String
        Dim specificPath2 As String
        Try
            ' Initialize objects.
            permSet = New Security.PermissionSet(Security.Permissions.PermissionState.None)
            specificPath1 = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\SampleVendor"
            specificPath2 = "C:\"
            Try
                permSet.AddPermission(New Security.Permissions.FileIOPermission(Security.Permissions.FileIOPermissionAccess.Write, specificPath1))
            Catch e2 As Exception
                MsgBox(e2.Message)
            End Try
            permSet.Demand()
            Console.WriteLine("Demand succeeded.")

            ' Add a permission and demand.
            permSet.AddPermission(New Security.Permissions.FileIOPermission(Security.Permissions.FileIOPermissionAccess.Write, specificPath2))
            permSet.Demand()

        Catch e As Exception
            MsgBox("An exception was thrown because of a write demand: " & e.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Decides where all settings files live. It probes write access by opening DocSettings.xml in
    ''' the common folder for writing, which creates the file or truncates it to empty. On success
    ''' the common folder is returned. On any exception, such as a missing folder or denied access,
    ''' the per-user ApplicationData folder is used instead and filled as described below. Every
    ''' file-path property calls this, so the probe repeats on each access.
    ''' </summary>
    Public ReadOnly Property LocalSettingsPath() As String
        Get
            Dim CommonSettingsPath As String = GlobalSettingsPath()
            Try
                Dim sw As System.IO.StreamWriter
                sw = New System.IO.StreamWriter(CommonSettingsPath & "\DocSettings.xml")
                sw.Close()
                sw.Dispose()
                sw = Nothing
                Return GlobalSettingsPath()
            Catch ex As Exception
                ' Per-user fallback folder. It is created if absent, and each known settings file
                ' is then made to exist there without overwriting a copy the user already has.
                Dim UserLocatoinApp As String = System.Environment.GetFolderPath( _
                    Environment.SpecialFolder.ApplicationData) & "\SampleVendor\HyDraw CAD900"
                If System.IO.Directory.Exists(UserLocatoinApp) = False Then
                    System.IO.Directory.CreateDirectory(UserLocatoinApp)
                End If
                ' Each file follows the same rule. If it already exists locally it is left alone.
                ' If it exists only in the common folder it is copied from there. If it exists in
                ' neither place, or the copy throws, the embedded resource text is written in its
                ' place.
                If CopyFileToLocal("Config.xml", UserLocatoinApp, CommonSettingsPath) = False Then
                    System.IO.File.WriteAllText(UserLocatoinApp & "\Config.xml", My.Resources.Config)
                End If
                If CopyFileToLocal("HyDrawUnits.xml", UserLocatoinApp, CommonSettingsPath) = False Then
                    System.IO.File.WriteAllText(UserLocatoinApp & "\HyDrawUnits.xml", My.Resources.HyDrawUnits)
                End If
                If CopyFileToLocal("ListsSettings.xml", UserLocatoinApp, CommonSettingsPath) = False Then
                    System.IO.File.WriteAllText(UserLocatoinApp & "\ListsSettings.xml", My.Resources.ListsSettings)
                End If
                If CopyFileToLocal("Settings.xml", UserLocatoinApp, CommonSettingsPath) = False Then
                    System.IO.File.WriteAllText(UserLocatoinApp & "\Settings.xml", My.Resources.Settings)
                End If
                If CopyFileToLocal("ConnectionLineProperty.xml", UserLocatoinApp, CommonSettingsPath) = False Then
                    System.IO.File.WriteAllText(UserLocatoinApp & "\ConnectionLineProperty.xml", My.Resources.ConnectionLineProperty)
                End If
                If CopyFileToLocal("DisplaySettings.xml", UserLocatoinApp, CommonSettingsPath) = False Then
                    System.IO.File.WriteAllText(UserLocatoinApp & "\DisplaySettings.xml", My.Resources.DisplaySettings)
                End If
                If CopyFileToLocal("UnitCategories.xml", UserLocatoinApp, CommonSettingsPath) = False Then
                    System.IO.File.WriteAllText(UserLocatoinApp & "\UnitCategories.xml", My.Resources.UnitCategories)
                End If
                If CopyFileToLocal("UnitConversion.xml", UserLocatoinApp, CommonSettingsPath) = False Then
                    System.IO.File.WriteAllText(UserLocatoinApp & "\UnitConversion.xml", My.Resources.UnitConversion)
                End If
                If CopyFileToLocal("Units.xml", UserLocatoinApp, CommonSettingsPath) = False Then
                    System.IO.File.WriteAllText(UserLocatoinApp & "\Units.xml", My.Resources.Units)
                End If
                If CopyFileToLocal("ProxySettings.dat", UserLocatoinApp, CommonSettingsPath) = False Then
                    System.IO.File.WriteAllText(UserLocatoinApp & "\ProxySettings.dat", My.Resources.ProxySettings)
                End If
                If CopyFileToLocal("OnlineDataAccessSettings.xml", UserLocatoinApp, CommonSettingsPath) = False Then
                    System.IO.File.WriteAllText(UserLocatoinApp & "\OnlineDataAccessSettings.xml", My.Resources.OnlineDataAccessSettings)
                End If
                ' The returned folder is the per-user one even though some files in it may be the
                ' embedded defaults rather than copies of the common ones.
                Return UserLocatoinApp
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Returns True when the local file already exists or was just copied from the common folder.
    ''' Returns False when the file is missing in both places or any I/O step throws. It never
    ''' overwrites an existing local file.
    ''' </summary>
    Private Function CopyFileToLocal(ByVal FileName As String, ByVal LocalPath As String, ByVal CommonPath As String) As Boolean
        Try
            If System.IO.File.Exists(LocalPath & "\" & FileName) = False Then
                If System.IO.File.Exists(CommonPath & "\" & FileName) = True Then
                    System.IO.File.Copy(CommonPath + "\" + FileName, LocalPath & "\" & FileName)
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
    ''' Flag persisted in Config.xml. Like the other setters, assigning it rewrites the file
    ''' immediately.
    ''' </summary>
    Public Property IsSettingsMigrated() As Boolean
        Get
            Return PathConfiguration.IsSettingsMigrated
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.IsSettingsMigrated = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Like the other file properties, this resolves through LocalSettingsPath each time it is
    ''' read.
    ''' </summary>
    Public ReadOnly Property ListsSettingsFile() As String
        Get
            Return LocalSettingsPath() + "\ListsSettings.xml"
        End Get
    End Property
    ''' <summary>
    ''' PortListSettings.xml is not among the files that LocalSettingsPath seeds in the per-user
    ''' folder, so in the fallback case it exists only if something else has created it.
    ''' </summary>
    Public ReadOnly Property PortsLsitSettingsFile() As String
        Get
            Return LocalSettingsPath() + "\PortListSettings.xml"
        End Get
    End Property
    ''' <summary>
    ''' Location of the serialized PathConfig that ReadConfig loads, SaveConfigFile writes and
    ''' CheckDataWritePermission reads on its own.
    ''' </summary>
    Public ReadOnly Property ConfigFile() As String
        Get
            Return LocalSettingsPath() + "\Config.xml"
        End Get
    End Property
    ''' <summary>
    ''' Location of the serialized Settings object that ReadData loads, SaveData writes and
    ''' SaveDocSetting copies byte for byte into the drawing.
    ''' </summary>
    Public ReadOnly Property SettingsFile() As String
        Get
            Return LocalSettingsPath() + "\Settings.xml"
        End Get
    End Property
    'For Setting License Server info
    Public Property LockServerPort() As String
        Get
            ' PathConfig keeps the port as an Integer. Reading it converts to text, and writing
            ' converts the text back, so a non-numeric value throws on the assignment before
            ' SaveConfigFile runs.
            Return PathConfiguration.LockServerPort
        End Get
        Set(ByVal value As String)
            PathConfiguration.LockServerPort = value
            SaveConfigFile()
        End Set
    End Property

    ''' <summary>
    ''' PathConfig stores the stand-alone mode as an integer. The getter compares its trimmed text
    ''' form to "1" and "0". Any other value, and any exception while reading, is treated as
    ''' stand-alone, so an unexpected value such as 2 yields True.
    ''' </summary>
    Public Property LockIsStandAlone() As Boolean
        Get
            Try
                Dim strIsStandAlone As String = PathConfiguration.LockIsStandAlone
                If Trim(strIsStandAlone) = "1" Then
                    Return True
                ElseIf Trim(strIsStandAlone) = "0" Then
                    Return False
                Else
                    Return True
                End If

            Catch ex As Exception
                Return True
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' The setter writes "1" or "0", which converts to the integer the config field holds.
            ' After a save, only the two values the getter recognises are ever stored.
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
    ''' Write permission for the local library. CheckDataWritePermission uses it when IsLocalData is
    ''' True.
    ''' </summary>
    Public Property IsLocalDataPermission() As Boolean
        Get
            Return PathConfiguration.IsLocalDataPermission
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.IsLocalDataPermission = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Write permission for the corporate library. CheckDataWritePermission uses it when
    ''' IsLocalData is False.
    ''' </summary>
    Public Property IsCorporateDataPermission() As Boolean
        Get
            Return PathConfiguration.IsCorporateDataPermission
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.IsCorporateDataPermission = value
            SaveConfigFile()
        End Set
    End Property
#End Region
#Region "Data"
    ''' <summary>
    ''' Switching the data source copies the three stored paths of the chosen source (local or
    ''' corporate) into the three active paths that DataPath, SymbolLibraryPath and
    ''' SubSystemDataPath expose, then saves once. For example, setting False makes DataPath equal
    ''' CorporateDataPath until the flag is set again.
    ''' </summary>
    Public Property IsLocalData() As Boolean
        Get
            Return PathConfiguration.IsLocalData
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.IsLocalData = value
            If value = True Then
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
#End Region
#Region "Get Attributes"

    Public ReadOnly Property ProductName() As String
        Get
            Return "HyDraw CAD900"
        End Get
    End Property
    Public ReadOnly Property ProductVersion() As String
        Get
            Return "CAD900 SP1"
        End Get
    End Property
    Public ReadOnly Property ProductBuildVersion() As String
        Get
            Return "900.0.1.8"
        End Get
    End Property
    Public ReadOnly Property IsRelease() As Boolean
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property CompanyName() As String
        Get
            Return "Sample Software Co."
        End Get
    End Property
    Public ReadOnly Property CopyRightInfo() As String
        Get
            Return "2016 " + CompanyName
        End Get
    End Property
    ''' <summary>
    ''' File name of the component database. IsValidLibraryPaths expects to find it directly inside
    ''' DataPath.
    ''' </summary>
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
            Return (Math.PI)
        End Get
    End Property
    ''' <summary>
    ''' Flag persisted in Config.xml. The setter rewrites the file immediately.
    ''' </summary>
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
    ''' Stored encoded. The setter passes the plain text through SavePassword, so Config.xml holds a
    ''' string of 0 and 1 digits, eight per character of the password wrapped in asterisks. The
    ''' getter reverses this with ReadPassword.
    ''' </summary>
    Public Property QMPassword() As String
        Get
            Return ReadPassword(PathConfiguration.QMPassword)
        End Get
        Set(ByVal value As String)
            Dim pws As String = SavePassword(value)
            PathConfiguration.QMPassword = pws
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Path persisted in Config.xml. The setter rewrites the file immediately.
    ''' </summary>
    Public Property MDToolLibraryPath() As String
        Get
            Return PathConfiguration.MDToolsLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.MDToolsLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    'Start--- Corporate conditions
    'Corporate Component data path
    Public Property DataPath() As String
        Get
            Return PathConfiguration.DataLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.DataLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Active symbol library path. The IsLocalData setter replaces it along with DataPath.
    ''' </summary>
    Public Property SymbolLibraryPath() As String
        Get
            Return PathConfiguration.SymbolLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.SymbolLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Active subsystem data path. The IsLocalData setter replaces it along with DataPath.
    ''' </summary>
    Public Property SubSystemDataPath() As String
        Get
            Return PathConfiguration.SubSystemDataPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.SubSystemDataPath = value
            SaveConfigFile()
        End Set
    End Property
    'End--- Corporate conditions
    Public Property LocalDataPath() As String
        Get
            Return PathConfiguration.LocalDataLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalDataLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' ReadData copies this value into every Settings object it returns, and SaveData writes the
    ''' Settings value back here. That keeps the port symbol in Config.xml rather than per drawing.
    ''' </summary>
    Public Property PortSymbol() As String
        Get
            Return PathConfiguration.PortSymbol
        End Get
        Set(ByVal value As String)
            PathConfiguration.PortSymbol = value
            SaveConfigFile()
        End Set
    End Property

    'Start---Local data computer conditions
    Public Property LocalSymbolLibraryPath() As String
        Get
            Return PathConfiguration.LocalSymbolLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalSymbolLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Stored local slot only. It becomes the active subsystem path when IsLocalData is set to
    ''' True.
    ''' </summary>
    Public Property LocalSubSystemDataPath() As String
        Get
            Return PathConfiguration.LocalSubSystemDataPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalSubSystemDataPath = value
            SaveConfigFile()
        End Set
    End Property
    'End--- Local data computer conditions
    Public Property CorporateDataPath() As String
        Get
            Return PathConfiguration.CorporateDataLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateDataLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Stored corporate slot only. It becomes the active symbol path when IsLocalData is set to
    ''' False.
    ''' </summary>
    Public Property CorporateSymbolLibraryPath() As String
        Get
            Return PathConfiguration.CorporateSymbolLibraryPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateSymbolLibraryPath = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Stored corporate slot only. It becomes the active subsystem path when IsLocalData is set to
    ''' False.
    ''' </summary>
    Public Property CorporateSubSystemDataPath() As String
        Get
            Return PathConfiguration.CorporateSubSystemDataPath
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateSubSystemDataPath = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Serial number persisted in Config.xml. The setter rewrites the file immediately.
    ''' </summary>
    Public Property ProductSerialNo() As String
        Get
            Return PathConfiguration.ProductSerialNumber
        End Get
        Set(ByVal value As String)
            PathConfiguration.ProductSerialNumber = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' ERP path persisted in Config.xml. The setter rewrites the file immediately.
    ''' </summary>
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

#End Region
#Region "General Subs"
    ''' <summary>
    ''' Checks cheapest first: any blank active path fails at once, then each folder must exist, and
    ''' finally the component database file must be present inside DataPath. All three paths come
    ''' from the active set chosen by IsLocalData.
    ''' </summary>
    Public Function IsValidLibraryPaths() As Boolean
        If DataPath.Trim = String.Empty Then Return False
        If SymbolLibraryPath.Trim = String.Empty Then Return False
        If SubSystemDataPath.Trim = String.Empty Then Return False

        If System.IO.Directory.Exists(DataPath) = False Then Return False
        If System.IO.Directory.Exists(SymbolLibraryPath) = False Then Return False
        If System.IO.Directory.Exists(SubSystemDataPath) = False Then Return False
        Dim strDBFilePath As String = DataPath & "\" & LibraryName
        If System.IO.File.Exists(strDBFilePath) = False Then Return False
        Return True
    End Function

    Public Function IsFileExist(ByVal FilePath As String) As Boolean
        Return IO.File.Exists(FilePath)
    End Function


    Public Function IsFolderExist(ByVal folderPath As String) As Boolean
        Return IO.Directory.Exists(folderPath)
    End Function

    ''' <summary>
    ''' Removes trailing backslashes one at a time by recursion. For example, "C:\Lib\\" becomes
    ''' "C:\Lib\", then "C:\Lib". A lone "\" becomes an empty string.
    ''' </summary>
    Public Function UnqualifyPath(ByVal strPath As String) As String
        Dim UnqualPath As String
        If Right(strPath, 1) = "\" Then
            Dim strTempPath As String
            strTempPath = Left(strPath, Len(strPath) - 1)
            UnqualPath = UnqualifyPath(strTempPath)
        Else
            UnqualPath = strPath
        End If
        Return UnqualPath
    End Function

    ''' <summary>
    ''' Wraps a value as a single-quoted literal and doubles any embedded apostrophes, so O'Neil
    ''' becomes 'O''Neil'.
    ''' </summary>
    Public Function AddQuotes(ByVal strVal As String) As String
        Return "'" & Replace(strVal, "'", "''") & "'"
    End Function

    ''' <summary>
    ''' Every new instance rereads Config.xml, which also runs the LocalSettingsPath probe. The
    ''' shared methods create a fresh instance whenever they need a path, so each of them sees the
    ''' configuration as it is on disk at that moment.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ReadConfig()
    End Sub

    ''' <summary>
    ''' Returns the text after the last backslash: "C:\a\b.dwg" gives "b.dwg". A string with no
    ''' backslash is returned whole, and one ending in a backslash gives an empty string.
    ''' </summary>
    Public Function GetFileName(ByVal FilePath As String) As String
        Dim RetFileName As String = String.Empty
        If Trim(FilePath) = "" Then
            RetFileName = ""
        Else
            Dim aryStr As Object
            aryStr = Split(FilePath, "\")
            RetFileName = aryStr(UBound(aryStr))
        End If
        Return RetFileName
    End Function
    ''' <summary>
    ''' Cuts off as many characters as GetFileExt returns. For example, "pump.v2.dwg" has extension
    ''' ".dwg", so the result is "pump.v2". A name without a dot is returned unchanged.
    ''' </summary>
    Public Function GetFileNameWithOutExt(ByVal FileName As String) As String
        Dim strFileExt As String
        If Trim(FileName) = "" Then
            GetFileNameWithOutExt = ""
        Else
            strFileExt = GetFileExt(FileName)
            Return Left(FileName, Len(FileName) - Len(strFileExt))
        End If
    End Function
    ''' <summary>
    ''' Joins every segment except the last, each followed by a backslash. For a file whose name
    ''' starts with "Custom_", the parent folder is moved under a "Custom" folder.
    ''' "D:\Lib\Pumps\Custom_X.dwg" becomes "D:\Lib\Custom\Pumps\". The path is left as is when the
    ''' grandparent is already named Custom, in any letter case.
    ''' </summary>
    Public Function GetFolderPath(ByVal FilePath As String) As String
        Dim RetFilePath As String
        If Trim(FilePath) = "" Then
            RetFilePath = ""
        Else
            Dim aryStr As String() = Split(FilePath, "\")
            Dim i As Short
            RetFilePath = ""

            For i = 0 To UBound(aryStr) - 1
                RetFilePath += aryStr(i) + "\"
            Next
            Dim splitcol As String() = aryStr
            ' The length check guarantees that the parent segment, at index Length-2, exists. The
            ' Custom test itself reads the grandparent at index Length-3.
            If splitcol.Length > 2 AndAlso splitcol(splitcol.Length - 1).StartsWith("Custom_") Then
                If splitcol(splitcol.Length - 3).ToUpper = "CUSTOM" Then
                    Return RetFilePath
                End If
                RetFilePath = RetFilePath.Replace(splitcol(splitcol.Length - 2) + "\", "")
                Return RetFilePath + "Custom\" + splitcol(splitcol.Length - 2) + "\"
            End If
            Return RetFilePath
        End If
        Return RetFilePath
    End Function

    ''' <summary>
    ''' Returns the last dot-separated part with its dot: "a.b.c" gives ".c", and "name" with no dot
    ''' gives an empty string. GetFileNameWithOutExt relies on this length.
    ''' </summary>
    Public Function GetFileExt(ByVal FileName As String) As String
        Dim RetFileName As String
        If Trim(FileName) = "" Then
            RetFileName = ""
        Else
            Dim aryStr As Object
            aryStr = Split(FileName, ".")
            If UBound(aryStr) > 0 Then
                RetFileName = "." & aryStr(UBound(aryStr))
            Else
                RetFileName = ""
            End If
        End If
        Return RetFileName
    End Function

    ''' <summary>
    ''' Turns a database null into an empty string so that field values can be assigned to strings
    ''' directly. Any other value goes through CStr.
    ''' </summary>
    Public Function isNullThenBlank(ByVal strVal As Object) As String
        If IsDBNull(strVal) Then
            Return ""
        Else
            Return CStr(strVal)
        End If
    End Function

    ''' <summary>
    ''' Formats with the en-US number format so the decimal separator is always a period. For
    ''' example, 2.5 gives "2.5" even when the current culture would write "2,5".
    ''' </summary>
    Public Function ConvertToEnUSLocale(ByVal strVal As Double) As String
        ' I want an en-US culture.
        Dim enUS As CultureInfo
        enUS = CultureInfo.CreateSpecificCulture("en-US")

        Return strVal.ToString(enUS.NumberFormat)
    End Function
    Public Function ConvertToCurrentLocale(ByVal strVal As String) As Double
        Dim cult As CultureInfo = CultureInfo.CurrentCulture
        Dim Val1 As Double = Val(strVal)
        Return Val1.ToString(cult.NumberFormat)
    End Function
#End Region
#Region "Read data"
    ''' <summary>
    ''' If no document is active, ReadData receives Nothing and returns the application settings
    ''' only. If reading a real document throws, the error is shown and the call is repeated without
    ''' a document, so callers still get a Settings object.
    ''' </summary>
    Public Function ReadDataFromActiveDocument() As Settings
        Dim currentDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim CurrentDocSetting As Settings = Nothing
        Try
            CurrentDocSetting = ReadData(currentDoc)
        Catch ex As Exception
            MsgBox(ex.Message)
            CurrentDocSetting = ReadData(Nothing)
        End Try
        Return CurrentDocSetting
    End Function

    ''' <summary>
    ''' Builds the effective settings. Settings.xml is loaded, or a new Settings is used if loading
    ''' fails. ShowDesignNote is forced on and PortSymbol is taken from the config. With no
    ''' document, that object is returned. Otherwise the drawing's stored copy is used if present;
    ''' if there is none, the application settings are first written into the drawing.
    ''' </summary>
    Public Shared Function ReadData(ByVal Doc As Document) As Settings

        Dim objDocSettings As Settings
        Dim AppSettings As Settings

        objDocSettings = Nothing
        AppSettings = Nothing

        Dim sr As System.IO.StreamReader
        Dim SettingsPath As String
        ' A fresh CUtility resolves the settings file location and the current PortSymbol from
        ' Config.xml as they are on disk now.
        Dim DefaultPath As New LanneTo_Utility.CUtility
        Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(Settings))

        SettingsPath = DefaultPath.SettingsFile
        Try
            sr = New System.IO.StreamReader(SettingsPath)
            AppSettings = ser.Deserialize(sr)
            sr.Close()
            sr = Nothing
            ser = Nothing
        Catch ex As Exception
            ' The reader variable starts as Nothing, so this closes it only when it was opened
            ' before deserialization failed.
            If sr IsNot Nothing Then sr.Close()
            AppSettings = New Settings
        End Try

        AppSettings.ShowDesignNote = True
        AppSettings.PortSymbol = DefaultPath.PortSymbol
        If IsNothing(Doc) = True Then
            Try
                Dim strDwgPath As String = AppSettings.TitleBlockPath
            Catch ex As Exception
            End Try
            Return AppSettings
        End If
        Try
            objDocSettings = GetDocSetting(Doc)
        Catch ex As Exception
        End Try
        ' A drawing without stored settings gets the current Settings.xml content and matching
        ' solenoid layer visibility. Failures there are ignored, so the application settings are
        ' still returned.
        If objDocSettings Is Nothing Then
            Try
                SaveDocSetting(AppSettings, Doc)
                SetSolenoidLayerVisibility(AppSettings, Doc)
            Catch ex As Exception
            End Try
            Return AppSettings
        End If
        ' These fields always come from the machine's Settings.xml and override the drawing's
        ' copy: startup panels, connection mode, gauge port details, distances and title block.
        ' All other fields keep the values stored in the drawing.
        objDocSettings.PropertyManagerLoadAtStartup = AppSettings.PropertyManagerLoadAtStartup
        objDocSettings.ExplorerLoadAtStartup = AppSettings.ExplorerLoadAtStartup
        objDocSettings.IsManualConnection = AppSettings.IsManualConnection
        objDocSettings.GaugePortType = AppSettings.GaugePortType
        objDocSettings.GaugePortSize = AppSettings.GaugePortSize
        objDocSettings.GaugePortPrefix = AppSettings.GaugePortPrefix
        objDocSettings.GaugeOpenPortShapeName = AppSettings.GaugeOpenPortShapeName
        objDocSettings.GaugeClosePortShapeName = AppSettings.GaugeClosePortShapeName
        objDocSettings.PortDistanceIN = AppSettings.PortDistanceIN
        objDocSettings.ConnectionDistanceIN = AppSettings.ConnectionDistanceIN
        objDocSettings.PortDistanceMM = AppSettings.PortDistanceMM
        objDocSettings.ConnectionDistanceMM = AppSettings.ConnectionDistanceMM
        objDocSettings.TitleBlockName = AppSettings.TitleBlockName
        objDocSettings.TitleBlockPath = AppSettings.TitleBlockPath
        objDocSettings.TitleBoderName = AppSettings.TitleBoderName
        objDocSettings.TitleInchSize = AppSettings.TitleInchSize
        objDocSettings.TitleMMSize = AppSettings.TitleMMSize
        Try
            objDocSettings.PortSymbol = DefaultPath.PortSymbol
        Catch ex As Exception
        End Try
        Return objDocSettings
    End Function
#End Region
#Region "Save Data"
    ''' <summary>
    ''' Overwrites Settings.xml with the given object and pushes its PortSymbol into Config.xml,
    ''' which saves that file too. When a document is given, it then copies the file into the
    ''' drawing. There is no error handling here, so I/O failures reach the caller.
    ''' </summary>
    Public Shared Sub SaveData(ByVal obj As Settings, ByVal Doc As Document)
        Dim objWriter As System.IO.StreamWriter
        Dim SettingsPath As String
        Dim Settings As New LanneTo_Utility.CUtility
        Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(Settings))
        SettingsPath = Settings.SettingsFile
        objWriter = New System.IO.StreamWriter(SettingsPath)
        ser.Serialize(objWriter, obj)
        objWriter.Close()
        ser = Nothing
        objWriter = Nothing
        Settings.PortSymbol = obj.PortSymbol
        Settings = Nothing
        ' SaveDocSetting stores the file just written rather than the object, so writing the file
        ' first is what makes the drawing receive the new values.
        If IsNothing(Doc) = False Then
            SaveDocSetting(obj, Doc)
        End If
    End Sub
#End Region
#Region "Data Writing permission"
    ''' <summary>
    ''' Rereads Config.xml itself instead of using the in-memory configuration and picks the local
    ''' or corporate permission according to IsLocalData. Any failure counts as no permission.
    ''' Passing LoadSetting True makes the check silent; otherwise a localized warning is shown
    ''' before returning False.
    ''' </summary>
    Public Function CheckDataWritePermission(Optional ByVal LoadSetting As Boolean = False) As Boolean
        Dim bolResVal As Boolean = False
        Try
            Dim objRead As System.IO.StreamReader
            Dim PathConfig As New PathConfig
            Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(PathConfig))
            Try
                objRead = New System.IO.StreamReader(Me.ConfigFile)
                PathConfig = ser.Deserialize(objRead)
                objRead.Close()

                If PathConfig.IsLocalData Then
                    bolResVal = PathConfig.IsLocalDataPermission
                Else
                    bolResVal = PathConfig.IsCorporateDataPermission
                End If
            Catch
                If objRead IsNot Nothing Then objRead.Close()
            End Try
            ser = Nothing
            objRead = Nothing
        Catch
        End Try
        If bolResVal = False Then
            If LoadSetting = False Then
                Dim ObjResMang As New VestLocalization.ResManager
                MsgBox(ObjResMang.GetString("YouDoNotHavePermissionToModifyTheLibrary") & System.Environment.NewLine & ObjResMang.GetString("SelectEnableLibraryModificationInTheHydrawOptionsAndTryAgain"), MsgBoxStyle.Exclamation, "HyDraw CAD")
                ObjResMang = Nothing
            End If
            Return False
        End If
        Return True
    End Function
#End Region
#Region "Save Reader Documents setting data"
    ''' <summary>
    ''' The US naming style turns the US text layer on and the EU layer off. Every other style does
    ''' the reverse, so exactly one of the two layers ends up visible.
    ''' </summary>
    Private Shared Sub SetSolenoidLayerVisibility(ByVal AppSetting As Settings, ByVal Doc As Document)
        If AppSetting.SolinoidNamingStyle = Settings.EnumSolenoidNamingStyle.kus Then
            ChangeSolinoidLayer("ISO_TEX_DES_EU", False, Doc)
            ChangeSolinoidLayer("ISO_TEX_DES_US", True, Doc)
        Else
            ChangeSolinoidLayer("ISO_TEX_DES_EU", True, Doc)
            ChangeSolinoidLayer("ISO_TEX_DES_US", False, Doc)
        End If
    End Sub
    ''' <summary>
    ''' Locks the document and uses an open-close transaction. It looks for a layer whose name
    ''' matches exactly and switches IsOff. If no such layer exists, it creates a yellow layer with
    ''' 0.25 mm line weight in the requested state. Any exception aborts the transaction, so the
    ''' layer table is left as it was.
    ''' </summary>
    Private Shared Sub ChangeSolinoidLayer(ByVal LayerName As String, ByVal IsVisible As Boolean, ByVal Doc As Document)
        Using curDoc As DocumentLock = Doc.LockDocument()
            ' Start a transaction
            Dim docTrans As OpenCloseTransaction = Doc.Database.TransactionManager.StartOpenCloseTransaction()
            ' Create a table record, set its properties
            Try
                Dim acLyrTbl As LayerTable
                Dim acLyrTblRec As LayerTableRecord
                Dim bolFound As Boolean = False
                acLyrTbl = docTrans.GetObject(Doc.Database.LayerTableId, OpenMode.ForRead)
                ' Check to see if the layer exists
                For Each stlayerrec As ObjectId In acLyrTbl
                    acLyrTblRec = docTrans.GetObject(stlayerrec, OpenMode.ForRead)
                    If acLyrTblRec.Name = LayerName Then
                        bolFound = True
                        ' The record is opened for read during the scan and only upgraded to write
                        ' for the matching layer, then downgraded again, so only one record is
                        ' ever open for write.
                        acLyrTblRec.UpgradeOpen()
                        acLyrTblRec.IsOff = Not IsVisible
                        acLyrTblRec.DowngradeOpen()
                        Exit For
                    End If
                Next
                If bolFound = False Then
                    acLyrTbl.UpgradeOpen()
                    acLyrTblRec = New LayerTableRecord
                    acLyrTblRec.Name = LayerName
                    acLyrTblRec.Color = Color.FromColor(System.Drawing.Color.Yellow)
                    acLyrTblRec.LineWeight = LineWeight.LineWeight025
                    acLyrTblRec.IsOff = Not IsVisible
                    acLyrTbl.Add(acLyrTblRec)
                    docTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
                    acLyrTbl.DowngradeOpen()
                End If
                docTrans.Commit()
            Catch ex As Exception
                ' Cancels the transaction
                docTrans.Abort()
            Finally
                docTrans.Dispose()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Wraps the text in asterisks so that ReadPassword can find its bounds even with leading or
    ''' trailing spaces. Each character code is then written as the low eight binary digits of
    ''' LongToBinary. For example, "*A*" has codes 42, 65 and 42 and becomes
    ''' "001010100100000100101010".
    ''' </summary>
    Private Function SavePassword(ByVal pws As String) As String
        ' Add delimiters so we can see any leading or trailing spaces.
        Dim wrapped_pw As String = "*" & pws & "*"

        Try
            ' Encode the password into binary.
            Dim binary_pw As String = ""
            For i As Integer = 0 To wrapped_pw.Length - 1
                Dim one_char As String = _
                    LongToBinary(Asc(wrapped_pw.Substring(i, 1)))
                binary_pw &= _
                    one_char.Substring(one_char.Length - 8)
            Next i
            Return binary_pw
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Decodes the bit string eight digits per character and splits on asterisks, taking the part
    ''' between the first two. For example, "*secret*" splits into "", "secret" and "" and returns
    ''' "secret".
    ''' </summary>
    Private Function ReadPassword(ByVal pws As String) As String
        Try
            ' Convert the binary password from the file to text.
            Dim hex_pw As String = ConvertBinaryToHex(pws)

            ' Strip the delimiters around the password.
            Dim wrapped_pw As String() = _
                hex_pw.Split("*")

            ' Return the result.
            Return wrapped_pw(1)
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Reads ProxySettings.dat as "auth;proxy;bits". Each flag field compared to 0 gives False for
    ''' "0" and True for any other number. The bit field is decoded and split into at most four
    ''' parts, so the password may contain semicolons; it is then cut at its last asterisk. Missing
    ''' fields or a missing file make the method return False, and some ByRef values may already be
    ''' set.
    ''' </summary>
    Public Function ReadProxySettings(ByRef host As String, _
  ByRef port As String, ByRef username As String, _
  ByRef password As String, ByRef IsProxyConnection As Boolean, ByRef IsAuthRequired As Boolean) As Boolean
        Dim FilePath As String = LocalSettingsPath() & "\ProxySettings.dat"
        Try
            Dim sr As New StreamReader(FilePath)
            Dim txt As String = sr.ReadToEnd
            sr.Close()
            Dim values As String() = _
                txt.Split(";")

            If values(0) = 0 Then IsAuthRequired = False Else IsAuthRequired = True
            If values(1) = 0 Then IsProxyConnection = False Else IsProxyConnection = True

            ' The bit field carries the newline that SaveConnectionSettings appends, but
            ' ConvertBinaryToHex trims it first, so only whole eight-digit groups are decoded.
            txt = ConvertBinaryToHex(values(2))
            values = _
                txt.Split(New Char() {";"c}, 4)
            host = values(0)
            port = values(1)
            username = values(2)
            password = values(3).Substring(0, values(3).LastIndexOf("*"c))
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes the same layout that ReadProxySettings expects: two flag fields of "1;" or "0;", then
    ''' host, port, user and password joined by semicolons and ended with an asterisk, all encoded
    ''' as eight binary digits per character. The file is overwritten. The result is False if the
    ''' write throws, otherwise True.
    ''' </summary>
    Public Function SaveConnectionSettings(ByVal IsAuTh As Boolean, ByVal IsProxy As Boolean, ByVal Host As String, ByVal Port As String, ByVal UserName As String, ByVal Password As String)
        Dim FilePath As String = LocalSettingsPath() & "\ProxySettings.dat"
        Dim strHex As String = String.Empty
        If IsAuTh = True Then
            strHex = strHex & 1 & ";"
        Else
            strHex = strHex & 0 & ";"
        End If
        If IsProxy = True Then
            strHex = strHex & 1 & ";"
        Else
            strHex = strHex & 0 & ";"
        End If

        ' The trailing asterisk marks where the password ends, because ReadProxySettings cuts the
        ' last field at its final asterisk.
        Dim strVal As String = Host & ";" & Port & ";" & UserName & ";" & Password & "*"
        Dim einaryCode As String = String.Empty
        For i As Integer = 0 To strVal.Length - 1
            Dim tmep As String = LongToBinary(Asc(strVal.Substring(i, 1)))
            einaryCode &= tmep.Substring(tmep.Length - 8)
        Next
        strHex = strHex & einaryCode
        Try
            Using sw As StreamWriter = New StreamWriter(FilePath, False)
                sw.WriteLine(strHex & ControlChars.NewLine)
                sw.Close()
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Turns each complete eight-digit group of 0 and 1 characters into one character through
    ''' BinaryToLong and Chr. For example, "0100000101000010" gives "AB". Leading and trailing
    ''' whitespace is trimmed first, and a trailing group shorter than eight digits is skipped.
    ''' </summary>
    Private Function ConvertBinaryToHex(ByVal Str As String) As String
        Dim strConvertedStr As String = String.Empty
        Str = Str.Trim
        Try
            For i = 0 To Str.Length - 1 Step 8
                If Str.Length - i >= 8 Then
                    Dim selStr As String = ""
                    selStr = Str.Substring(i, 8)
                    Dim sum As Long = BinaryToLong(selStr)
                    strConvertedStr &= Chr(sum)
                End If
            Next
        Catch ex As Exception
            Return strConvertedStr
        End Try
        Return strConvertedStr
    End Function
    ''' <summary>
    ''' Formats the value as hexadecimal, pads it to 16 digits and expands each digit into four
    ''' bits, giving 64 binary digits. With separate_bytes on, which is the default, a space follows
    ''' every eight bits, giving 71 characters. Callers take the last eight characters, which is the
    ''' low byte: 65 ends in "01000001".
    ''' </summary>
    Private Function LongToBinary( _
    ByVal long_value As Long, _
    Optional ByVal separate_bytes As Boolean = True) _
        As String
        Dim result_str As String = long_value.ToString("X")

        ' Pad out the string on the left with 0's so the length is 16.
        result_str = result_str.PadLeft(16, "0")

        ' Convert each digit into a group of four binary digits.
        Dim bit_string As String = ""
        For hex_digit As Integer = 0 To result_str.Length - 1
            ' Set dec_value to the digit's value as a decimal.
            Dim dec_value As Integer = Integer.Parse( _
                result_str.Substring(hex_digit, 1), _
                System.Globalization.NumberStyles.HexNumber)

            ' Convert dec_value into a 4-bit binary value.
            Dim bit_mask As Integer = &H8
            Dim digit_bits As String = ""
            For bit_num As Integer = 0 To 3
                ' The masks 8, 4, 2 and 1 test each bit of the hexadecimal digit from high to low.
                ' Any nonzero And result counts as True.
                If (dec_value And bit_mask) Then
                    digit_bits = digit_bits & "1"
                Else
                    digit_bits = digit_bits & "0"
                End If
                bit_mask \= 2
            Next bit_num

            ' Add the bits to our bits.
            bit_string &= digit_bits
        Next hex_digit

        ' Separate the bytes if desired.
        If separate_bytes Then
            Dim sep_string As String = ""
            For pos As Integer = 0 To bit_string.Length - 1 Step 8
                sep_string &= bit_string.Substring(pos, 8) & " "
            Next pos
            bit_string = sep_string.Substring(0, _
                sep_string.Length - 1)
        End If

        Return bit_string
    End Function
    ''' <summary>
    ''' Removes an optional "&amp;B" prefix and spaces and pads the string on the left to 64 digits.
    ''' Each group of four is then rebuilt as a hexadecimal digit and the whole is parsed as a Long.
    ''' For example, "01000001" ends with the groups 0100 and 0001, giving hexadecimal 41, which is
    ''' 65. Any character other than "1" counts as 0.
    ''' </summary>
    Private Function BinaryToLong(ByVal binary_value As String) As Long
        ' Strip out spaces, &B, and other things.
        binary_value = binary_value.Trim.ToUpper
        If binary_value.StartsWith("&B") Then _
            binary_value = binary_value.Substring(2)
        binary_value = binary_value.Replace(" ", "")

        ' Prepend enough 0's to make the length 64.
        binary_value = binary_value.PadLeft(64, "0")

        ' Pick off each four digits and convert to hex.
        Dim hex_value As String = ""
        For hex_digit As Integer = 0 To 15
            ' Convert this digit to hex.
            Dim bit_value As Integer = 1
            Dim dec_value As Integer = 0
            For bit_num As Integer = 3 To 0 Step -1
                If binary_value.Substring(hex_digit * 4 + _
                    bit_num, 1).Equals("1") Then
                    dec_value += bit_value
                End If
                bit_value *= 2
            Next bit_num

            ' Now we have dec_value.
            hex_value = hex_value & dec_value.ToString("X")
        Next hex_digit

        ' Convert to an integer.
        Return Long.Parse(hex_value, _
            Globalization.NumberStyles.HexNumber)
    End Function

    ''' <summary>
    ''' Fetches the drawing's settings text and, when it is not empty, writes it to DocSettings.xml
    ''' in the settings folder. It then deserializes Settings from that file. A deserialization
    ''' failure yields Nothing, and any other exception leaves the function returning Nothing, which
    ''' ReadData treats as a drawing without settings.
    ''' </summary>
    Private Shared Function GetDocSetting(ByVal Doc As Document) As Settings
        Try
            Dim objAppSetting As Settings = Nothing
            Dim config As CUtility
            Dim stringBuffer As String = String.Empty
            config = New CUtility
            Dim stringPath As String = config.LocalSettingsPath() + "\DocSettings.xml"
            config = Nothing
            stringBuffer = ReadSettings(Doc, "HyDrawSettings")

            If (stringBuffer.Trim IsNot String.Empty) Then
                Dim fStream1 As System.IO.StreamWriter
                Dim DocSettingsPath As String = stringPath
                fStream1 = New System.IO.StreamWriter(DocSettingsPath)
                fStream1.Write(stringBuffer)
                fStream1.Close()
                fStream1 = Nothing
                Dim sr As New System.IO.StreamReader(DocSettingsPath)
                Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(Settings))
                Try
                    objAppSetting = ser.Deserialize(sr)
                Catch ex As Exception
                End Try
                sr.Close()
                ser = Nothing
                sr = Nothing
            End If
            Return objAppSetting
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' The entries are kept on the extension dictionary of the named objects dictionary, the same
    ''' place AddToExtDictionary writes to. A drawing whose dictionary has no extension, or any
    ''' failure while reading, gives an empty string.
    ''' </summary>
    Private Shared Function ReadSettings(ByVal Doc As Document, ByVal XRecordName As String) As String

        Dim DB As OpenCloseTransaction
        Dim ResultBuffer As String = String.Empty

        DB = Doc.Database.TransactionManager.StartOpenCloseTransaction()
        Try

            Dim cadDict As DBDictionary
            'TYPE OF DICTIONARY 
            Dim NODEID As ObjectId
            'ASSIGN NODE ID AS OBJECT ID
            cadDict = DB.GetObject(Doc.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            'TO GET THE DICTIONARY OF OBJECTS IN DB
            NODEID = cadDict.ExtensionDictionary
            'GET THE EXTENSION DICTIONARY AS NODE ID
            If Not (NODEID.IsNull) Then
                Dim xdic As DBDictionary
                xdic = DB.GetObject(NODEID, OpenMode.ForRead)
                'IF THE NODE ID IS NOT EQUAL TO NULL THEN FETCH THE OBJECT IN READ MODE.
                ResultBuffer = ReadDictionary(xdic, XRecordName)
            End If
            DB.Commit()
        Catch ex As Exception
            DB.Abort()
        Finally
            DB.Dispose()
        End Try
        Return ResultBuffer
    End Function

    ''' <summary>
    ''' GetAt throws for a name that is not in the dictionary. The empty catch turns that into an
    ''' empty result, which callers read as nothing stored.
    ''' </summary>
    Public Shared Function ReadDictionary(ByVal DictionaryIn As DBDictionary, ByVal XRecordName As String) As String
        Dim DB As OpenCloseTransaction
        Dim ResultBuffer As String = String.Empty
        DB = DictionaryIn.Database.TransactionManager.StartOpenCloseTransaction()
        Try
            Dim Dxfitem As Xrecord
            'VARIABLE CONTAINING THE DICTIONARY RECORDS SUCH AS FLOW,VEL ETC
            Dim myResBuffer As ResultBuffer
            Dxfitem = DB.GetObject(DictionaryIn.GetAt(XRecordName), OpenMode.ForRead)
            'THROUGH THE DICTIONARY GET THE LABLED XRECORDNAME ALSO MENTIONED IN PROPERTY TAB
            myResBuffer = Dxfitem.Data
            'IT GETS THE DETAILS OF THE FETCHED RECORDS LIKE VALUE,TYPE ETC
            ResultBuffer = GetStrFromBuffer(myResBuffer, XRecordName)
            DB.Commit()
        Catch ex As Exception

        Finally
            DB.Dispose()
        End Try
        Return ResultBuffer
    End Function
    ''' <summary>
    ''' Works on the active document. If the linetype, upper-cased, is not in the table, it is
    ''' loaded from the product's own .lin file, and from acad.lin if that load throws. If the
    ''' second load also throws, the transaction is aborted.
    ''' </summary>
    Friend Shared Sub CheckNLoadLineType(ByVal LineType As String)
        Dim tr As Transaction = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()

        Try
            Dim acLineTypeTable As LinetypeTable
            acLineTypeTable = tr.GetObject(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.LinetypeTableId, OpenMode.ForRead)

            If acLineTypeTable.Has(LineType.ToUpper()) = False Then
                Try
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.LoadLineTypeFile(LineType.ToUpper(), "HyDraw.lin")
                Catch

                    Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.LoadLineTypeFile(LineType.ToUpper(), "acad.lin")
                End Try
            End If

            tr.Commit()
        Catch ex As System.Exception
            tr.Abort()
        Finally
            tr.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Copies the current Settings.xml file, not the obj argument, into the drawing as one result
    ''' buffer: a text item with the file name, an opening "{" control string, the file bytes in
    ''' chunks of at most 127 bytes, and a closing "}". For example, a 300-byte file gives chunks of
    ''' 127, 127 and 46 bytes.
    ''' </summary>
    Private Shared Sub SaveDocSetting(ByVal obj As Settings, ByVal Doc As Document)
        ' PushDbmod and PopDbmod save and restore the drawing's modified state, so storing
        ' settings does not by itself mark the drawing as changed.
        Doc.PushDbmod()
        Dim SettingsPath As String
        Dim Settings As New LanneTo_Utility.CUtility
        SettingsPath = Settings.SettingsFile
        Settings = Nothing
        Dim FileInf As New System.IO.FileInfo(SettingsPath)
        Dim fileName As String = FileInf.Name
        Dim rb As ResultBuffer = New ResultBuffer(New TypedValue(CInt(DxfCode.Text), fileName))
        rb.Add(New TypedValue(CInt(DxfCode.ControlString), "{"))
        Dim settingsReader As BinaryReader = New BinaryReader(FileInf.Open(FileMode.Open))
        ' 127 bytes is the size limit of a binary chunk item. GetStrFromBuffer joins the chunks
        ' again in the same order.
        Dim Arr() As Byte = settingsReader.ReadBytes(127)
        While Arr.Length > 0
            rb.Add(New TypedValue(CInt(DxfCode.BinaryChunk), Arr))
            Arr = settingsReader.ReadBytes(127)
        End While
        settingsReader.Close()
        rb.Add(New TypedValue(CInt(DxfCode.ControlString), "}"))
        'ADD
        Dim oDocumentLock As DocumentLock
        oDocumentLock = Doc.LockDocument()
        AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HyDrawSettings", rb)
        oDocumentLock.Dispose()
        Doc.PopDbmod()
    End Sub
    ''' <summary>
    ''' Opens the target object for write, ensures it has an extension dictionary and stores the
    ''' data under EntryName in a new Xrecord. SetAt replaces any existing entry of that name, so
    ''' each save overwrites the previous value. Any failure aborts the transaction, leaving the old
    ''' entry in place.
    ''' </summary>
    Public Shared Sub AddToExtDictionary(ByVal EntityID As ObjectId, ByVal EntryName As String, ByVal EntryData As ResultBuffer)
        Dim DB As OpenCloseTransaction
        DB = EntityID.Database.TransactionManager.StartOpenCloseTransaction()

        Try
            Dim Obj1 As DBObject
            Dim XrecObj As Xrecord
            Dim xdict As DBDictionary
            Obj1 = DB.GetObject(EntityID, OpenMode.ForWrite)
            XrecObj = New Xrecord()
            XrecObj.Data = EntryData
            ' CreateExtensionDictionary is guarded because an object may already have one. The
            ' existing dictionary is then opened on the next line and reused.
            Try
                Obj1.CreateExtensionDictionary()
            Catch ex As Exception
            End Try
            xdict = DB.GetObject(Obj1.ExtensionDictionary, OpenMode.ForWrite)
            xdict.SetAt(EntryName, XrecObj)
            DB.AddNewlyCreatedDBObject(XrecObj, True)
            DB.Commit()
        Catch ex As System.Exception
            DB.Abort()
        Finally
            DB.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' For the item and hose counters, it returns the first text item, DXF code 1. For the settings
    ''' entry, it collects every binary chunk, code 310, between the "{" and "}" control strings and
    ''' appends it to one byte array. That array is then decoded as UTF-8. A settings entry without
    ''' an opening brace yields an empty string.
    ''' </summary>
    Private Shared Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer, ByVal XRecordName As String) As String
        Dim type As Integer = 1
        Dim arrByte1() As Byte
        Dim retVal As String = String.Empty
        Dim objItem As TypedValue
        For Each objItem In myResBuffer
            If XRecordName = "ItemID" Then
                If objItem.TypeCode = 1 Then
                    retVal = objItem.Value.ToString
                    Exit For
                End If
            ElseIf XRecordName = "HoseID" Then
                If objItem.TypeCode = 1 Then
                    retVal = objItem.Value.ToString
                    Exit For
                End If
            ElseIf XRecordName = "HyDrawSettings" Then
                ' A local declared inside a loop keeps its value between iterations, so once "{"
                ' has been seen, IsReadData stays True for the following chunks until "}" ends the
                ' loop.
                Dim IsReadData As Boolean
                Dim arrByte() As Byte
                If objItem.TypeCode = CInt(DxfCode.ControlString) Then
                    Select Case True
                        Case objItem.Value = "{"
                            IsReadData = True
                        Case objItem.Value = "}"
                            Exit For
                    End Select
                End If
                If IsReadData = True And objItem.TypeCode = 310 Then
                    arrByte = objItem.Value
                    Dim len2 As Integer
                    ' The first chunk starts the array at offset 0, and each later one is appended
                    ' at the current length. For chunks of 127 and 46 bytes, the array grows to
                    ' 127 bytes and then to 173, with the second chunk copied in at offset 127.
                    If type = 1 Then
                        len2 = 0
                        type = 2
                    Else
                        len2 = arrByte1.Length
                        type = type + 1
                    End If
                    Dim len1 As Integer = len2 + arrByte.Length - 1
                    ReDim Preserve arrByte1(len1)
                    arrByte.CopyTo(arrByte1, len2)
                End If
            End If
        Next
        If IsNothing(arrByte1) = False Then
            retVal = ByteArrayToStr(arrByte1)
        End If
        Try
            ' If the decoded settings text does not begin with the XML declaration but starts with
            ' three question marks, those three characters are removed so the text starts with the
            ' declaration and can be deserialized.
            If XRecordName = "HyDrawSettings" Then
                If retVal.StartsWith("<?") = False Then
                    If retVal.StartsWith("???") Then
                        retVal = retVal.Remove(0, 3)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Appends a timestamped line to a fixed text file on drive D. Any failure, such as a missing
    ''' drive, is ignored.
    ''' </summary>
    Public Shared Sub Log(ByVal str As String)
        Try
            Dim strText = "D:\ARX.txt"
            Using sw As New StreamWriter(strText, True)
                sw.WriteLine(Now() & ":" & str & ControlChars.NewLine)
                sw.Close()
            End Using
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Decodes the bytes as UTF-8, the encoding used for the settings chunks read back from the
    ''' drawing.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        ' Converts a Byte array to a string
        Dim ByteConverter As New System.Text.UTF8Encoding()
        ByteArrayToStr = ByteConverter.GetString(dBytes)
    End Function
    ''' <summary>
    ''' Stores the value as a single text item under the "ItemID" entry. AddToExtDictionary runs its
    ''' own transaction and commits it, so the value is saved even though this outer transaction
    ''' opens no objects.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsed(ByVal LastItemIDUsed As String, ByVal Doc As Document)
        Dim db As Transaction = Doc.Database.TransactionManager.StartTransaction
        Try
            Dim oDocumentLock As DocumentLock
            Dim ResultBuff As ResultBuffer
            Dim arrtypeval(0) As TypedValue
            With arrtypeval
                .SetValue(New TypedValue(CInt(DxfCode.Text), LastItemIDUsed), 0)
            End With
            ResultBuff = New ResultBuffer(arrtypeval)
            oDocumentLock = Doc.LockDocument()
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ItemID", ResultBuff)
            oDocumentLock.Dispose()
            db.Commit()
        Catch ex As Exception
            db.Abort()
        Finally
            db.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the counter like the other overload, then writes the same value into the first
    ''' attribute tagged ITEM# on the given block reference. The counter is committed by
    ''' AddToExtDictionary first, so it stays saved even if the entity is not a block reference and
    ''' this transaction is aborted.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsed(ByVal oEntityId As ObjectId, ByVal LastItemIDUsed As String, ByVal Doc As Document)
        Dim acBlkRef As BlockReference
        Dim acAttRef As AttributeReference
        Dim acTrans As Transaction = oEntityId.Database.TransactionManager.StartTransaction
        Dim oDocumentLock As DocumentLock = Doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim ResultBuff As ResultBuffer
            Dim arrtypeval(0) As TypedValue
            With arrtypeval
                .SetValue(New TypedValue(CInt(DxfCode.Text), LastItemIDUsed), 0)
            End With
            ResultBuff = New ResultBuffer(arrtypeval)
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ItemID", ResultBuff)
            acBlkRef = acTrans.GetObject(oEntityId, OpenMode.ForRead)
            Dim attCol As AttributeCollection = acBlkRef.AttributeCollection
            For Each obj As Object In attCol
                Dim AttdId As ObjectId
                AttdId = obj
                acAttRef = acTrans.GetObject(AttdId, OpenMode.ForWrite)
                If acAttRef.Tag = "ITEM#" Then
                    acAttRef.TextString = LastItemIDUsed
                    acAttRef.Dispose()
                    Exit For
                End If
            Next
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            oDocumentLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns "1" when the drawing has no stored item counter yet. Otherwise it returns the
    ''' successor of the stored value; nothing is saved here.
    ''' </summary>
    Public Shared Function GetNewItemID(ByVal Doc As Document) As String
        Dim strVal As String = String.Empty
        strVal = ReadSettings(Doc, "ItemID")
        If strVal.Trim = String.Empty Then Return 1
        Return GetNewItemID(strVal)
    End Function
    ''' <summary>
    ''' Increments an identifier. A plain integer goes up by one: "7" gives "8". Otherwise the
    ''' numeric suffix found by SplitText goes up: "P12" gives "P13", and a negative suffix goes
    ''' down, so "A-3" gives "A-4". A final letter advances, so "A" gives "B". After Z or z the
    ''' letter wraps to A or a and the prefix changes: "AZ" gives "BA", "Z" gives "ZA".
    ''' </summary>
    Public Shared Function GetNewItemID(ByVal CurrentID As String) As String
        Dim strCheck As String = CurrentID
        Dim NewNo As Integer = 0
        If strCheck.Trim = String.Empty Then Return 1

        If Integer.TryParse(strCheck, NewNo) Then
            NewNo = NewNo + 1
            Return NewNo.ToString
        End If

        Dim Num As Integer
        Dim RetVal As String = String.Empty
        Dim FirstPart As String = String.Empty
        If strCheck.Length > 1 Then
            SplitText(strCheck, FirstPart, RetVal)
        Else
            RetVal = strCheck
            FirstPart = String.Empty
        End If
        If Integer.TryParse(RetVal, Num) Then
            If Num < 0 Then
                Num = Num - 1
                Return FirstPart + Num.ToString
            Else
                Num = Num + 1
                Return FirstPart + Num.ToString
            End If
        Else
            ' Reached only with a single character, because SplitText returns the last character
            ' alone when it is not numeric. Its character code is taken for the letter arithmetic
            ' below.
            Num = Convert.ToInt32(Convert.ToChar(RetVal))
            If Char.ToUpper(RetVal, New CultureInfo("en-US")) <> "Z" Then
                Num = Num + 1
                Return FirstPart + Convert.ToChar(Num)
            Else
                ' Subtracting 25 turns Z (90) into A (65) and z (122) into a (97).
                Num = Num - 25
                If FirstPart = String.Empty Then
                    FirstPart = RetVal
                Else
                    FirstPart = ChangeFirstPart(FirstPart)
                End If
                Return FirstPart + Convert.ToChar(Num)
            End If
        End If
    End Function
    ''' <summary>
    ''' Advances the last letter of the prefix: letters A to Y and a to y step forward by one, while
    ''' Z or z leaves the prefix whole and appends "A" or "a". Any other final character leaves the
    ''' prefix unchanged, so "12Z" gives "12A".
    ''' </summary>
    Private Shared Function ChangeFirstPart(ByVal FPart As String) As String
        If Not FPart.Trim = String.Empty Then
            Dim RetVal As String
            RetVal = FPart.Substring(FPart.Length - 1)
            Dim Num As Int32
            Num = Convert.ToInt32(Convert.ToChar(RetVal))
            If Num > 64 And Num < 90 Then
                Return FPart.Substring(0, FPart.Length - 1) & Convert.ToChar(Num + 1)
            ElseIf Num = 90 Then
                Return FPart + "A"
            ElseIf Num > 96 And Num < 122 Then
                Return FPart.Substring(0, FPart.Length - 1) & Convert.ToChar(Num + 1)
            ElseIf Num = 122 Then
                Return FPart + "a"
            End If
        End If
        Return FPart
    End Function
    ''' <summary>
    ''' Finds the longest numeric suffix by growing it one character at a time from the right until
    ''' it no longer parses, then stepping back one. "PT105" gives "PT" and "105". When the last
    ''' character is not numeric, the suffix is that character alone. When the whole text parses,
    ''' the prefix ends up empty.
    ''' </summary>
    Public Shared Sub SplitText(ByVal TextToSplit As String, ByRef FisrtPart As String, ByRef Secondpart As String)
        Dim mLength As Integer
        mLength = TextToSplit.Length
        For i As Integer = 1 To mLength
            Secondpart = TextToSplit.Substring(mLength - i)
            FisrtPart = TextToSplit.Substring(0, mLength - i)
            Dim Num As Integer
            If Integer.TryParse(Secondpart, Num) = False Then
                If i > 1 Then
                    Secondpart = TextToSplit.Substring(mLength - (i - 1))
                    FisrtPart = TextToSplit.Substring(0, mLength - (i - 1))
                Else
                    Exit For
                End If
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same storage as SaveLastItemIDUsed, but under the "HoseID" entry, so hose and item numbering
    ''' advance independently.
    ''' </summary>
    Public Shared Sub SaveLastHoseIDUsed(ByVal LastItemIDUsed As String, ByVal Doc As Document)
        Dim db As Transaction = Doc.Database.TransactionManager.StartTransaction
        Try
            Dim oDocumentLock As DocumentLock
            Dim ResultBuff As ResultBuffer
            Dim arrtypeval(0) As TypedValue
            With arrtypeval
                .SetValue(New TypedValue(CInt(DxfCode.Text), LastItemIDUsed), 0)
            End With
            ResultBuff = New ResultBuffer(arrtypeval)
            oDocumentLock = Doc.LockDocument()
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HoseID", ResultBuff)
            oDocumentLock.Dispose()
            db.Commit()
        Catch ex As Exception
            db.Abort()
        Finally
            db.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Updates the "HoseID" entry and then the first attribute tagged ITEM# on the block reference,
    ''' the same tag the item overload writes. As there, the counter is committed even if updating
    ''' the attribute fails.
    ''' </summary>
    Public Shared Sub SaveLastHoseIDUsed(ByVal oEntityId As ObjectId, ByVal LastItemIDUsed As String, ByVal Doc As Document)
        Dim acBlkRef As BlockReference
        Dim acAttRef As AttributeReference
        Dim acTrans As Transaction = oEntityId.Database.TransactionManager.StartTransaction
        Dim oDocumentLock As DocumentLock = Doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim ResultBuff As ResultBuffer
            Dim arrtypeval(0) As TypedValue
            With arrtypeval
                .SetValue(New TypedValue(CInt(DxfCode.Text), LastItemIDUsed), 0)
            End With
            ResultBuff = New ResultBuffer(arrtypeval)
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HoseID", ResultBuff)
            acBlkRef = acTrans.GetObject(oEntityId, OpenMode.ForRead)
            Dim attCol As AttributeCollection = acBlkRef.AttributeCollection
            For Each obj As Object In attCol
                Dim AttdId As ObjectId
                AttdId = obj
                acAttRef = acTrans.GetObject(AttdId, OpenMode.ForWrite)
                If acAttRef.Tag = "ITEM#" Then
                    acAttRef.TextString = LastItemIDUsed
                    acAttRef.Dispose()
                    Exit For
                End If
            Next
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            oDocumentLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns "1" when no hose counter is stored yet. Otherwise it applies the same increment
    ''' rules as item identifiers.
    ''' </summary>
    Public Shared Function GetNewHoseID(ByVal Doc As Document) As String
        Dim strVal As String = String.Empty
        strVal = ReadSettings(Doc, "HoseID")
        If strVal.Trim = String.Empty Then Return 1
        Return GetNewItemID(strVal)
    End Function
    ''' <summary>
    ''' Compares the text with localized display names, so the input must be in the current resource
    ''' language. Any text that matches none of them gives kNone.
    ''' </summary>
    Public Shared Function GetBalloonTypeIndex(ByVal BalloonTypeString As String) As Settings.EnumBalloonType
        Dim ResMang As New VestLocalization.ResManager
        Select Case BalloonTypeString
            Case ResMang.GetString("None")
                Return Settings.EnumBalloonType.kNone
            Case ResMang.GetString("Circle")
                Return Settings.EnumBalloonType.kCircle
            Case ResMang.GetString("Oval")
                Return Settings.EnumBalloonType.kOval
            Case ResMang.GetString("Rectangle")
                Return Settings.EnumBalloonType.kRectangle
            Case ResMang.GetString("RoundedRectangle")
                Return Settings.EnumBalloonType.kRoundedRectangle
            Case ResMang.GetString("Hexagon")
                Return Settings.EnumBalloonType.kHexagon
            Case Else
                Return Settings.EnumBalloonType.kNone
        End Select
    End Function

#End Region
#Region "Configuration file"

    ''' <summary>
    ''' A default PathConfig is assigned before anything else, so that even if resolving the file
    ''' path throws, the instance still holds a configuration. A missing or unreadable Config.xml
    ''' also leaves the defaults in place.
    ''' </summary>
    Private Sub ReadConfig()
        Try
            PathConfiguration = New PathConfig
            Dim objRead As System.IO.StreamReader
            Dim strPath As String
            Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(PathConfig))
            strPath = ConfigFile
            Try
                objRead = New System.IO.StreamReader(strPath)
                PathConfiguration = ser.Deserialize(objRead)
                objRead.Close()
            Catch ex As Exception
                If objRead IsNot Nothing Then objRead.Close()
                PathConfiguration = New PathConfig
            End Try
            ser = Nothing
            objRead = Nothing
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Unit labels start with a space so they can be appended straight after a number, as in "12
    ''' gpm". Any unit type other than kImperial is given the metric label.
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
#Region "Configuration Path Configurations"
    ''' <summary>
    ''' Serialized to and from Config.xml with XmlSerializer. Each public read/write property
    ''' becomes an element. The field initializers act as defaults for any element missing from the
    ''' file, because the serializer constructs the object first and then sets only the elements it
    ''' finds.
    ''' </summary>
    Public Class PathConfig
        Private mvarLockComputerName As String = String.Empty '<---Active Lock computer name
        ''' <summary>
        ''' 1 means stand-alone licensing, the value CUtility.LockIsStandAlone also assumes for
        ''' anything unrecognised.
        ''' </summary>
        Private mvrIsStandAlone As Integer = 1
        Private mvrLockServerPort As Integer = 8085
        Private mvrProductSerialNumber As String = "CAD900-Trial"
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
        ''' Both permission flags start False, so CheckDataWritePermission refuses library changes
        ''' until one of them is enabled.
        ''' </summary>
        Private mvrIsLocalDataPermission As Boolean = False
        Private mvrIscorporateDataPermission As Boolean = False
        Private mvrIsLocalData As Boolean = False
        Private mvrMDToolsLibraryPath As String = String.Empty
        Private bolUseMDToolsData As Boolean = False
        Private strQMPassword As String = String.Empty
        Private strQMUserName As String = String.Empty
        Private bolSettingsMigrated As Boolean = False
        ''' <summary>
        ''' Default port symbol name. ReadData copies it into every Settings object it returns.
        ''' </summary>
        Private mvrPortSymbol As String = "Circle" '<---ENUM EnumPortSymbolType
        Private mvarERPPath As String = String.Empty
        'Commands to enable the user to easily integrate ERP, Oracle custom online linking
        Private mvarERPOnlinePath As String = String.Empty
        Private mvarERPIsOnline As Boolean = False
        Private mvarERPSearchUsingModelCode As Boolean = True
        Private mvarERPColumnName As String = String.Empty

        Public Property QMUserName() As String
            Get
                Return strQMUserName
            End Get
            Set(ByVal value As String)
                strQMUserName = value
            End Set
        End Property
        Public Property IsSettingsMigrated() As Boolean
            Get
                Return bolSettingsMigrated
            End Get
            Set(ByVal value As Boolean)
                bolSettingsMigrated = value
            End Set
        End Property
        Public Property QMPassword() As String
            Get
                Return strQMPassword
            End Get
            Set(ByVal value As String)
                strQMPassword = value
            End Set
        End Property
        Public Property UseMDToolsData() As Boolean
            Get
                Return bolUseMDToolsData
            End Get
            Set(ByVal Value As Boolean)
                bolUseMDToolsData = Value
            End Set
        End Property
        Public Property MDToolsLibraryPath() As String
            Get
                Return mvrMDToolsLibraryPath
            End Get
            Set(ByVal Value As String)
                mvrMDToolsLibraryPath = Value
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
        Public Property LockIsStandAlone() As Integer
            Get
                Return mvrIsStandAlone
            End Get
            Set(ByVal value As Integer)
                mvrIsStandAlone = value
            End Set
        End Property
        Public Property IsLocalData() As Boolean
            Get
                Return mvrIsLocalData
            End Get
            Set(ByVal value As Boolean)
                mvrIsLocalData = value
            End Set
        End Property
        Public Property IsLocalDataPermission() As Boolean
            Get
                Return mvrIsLocalDataPermission
            End Get
            Set(ByVal value As Boolean)
                mvrIsLocalDataPermission = value
            End Set
        End Property
        Public Property IsCorporateDataPermission() As Boolean
            Get
                Return mvrIscorporateDataPermission
            End Get
            Set(ByVal value As Boolean)
                mvrIscorporateDataPermission = value
            End Set
        End Property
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
        'Start--- Corporate conditions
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
        'End--- Corporate conditions
        'Start---Local data computer conditions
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
        'End--- Local data computer conditions
        'Start---Corporate data computer conditions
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
        'End--- Corporate data computer conditions
        Public Property LockAppId() As String
            Get
                Return mvrLockAppId
            End Get
            Set(ByVal value As String)
                mvrLockAppId = value
            End Set
        End Property
        'Commands to enable the user to easily integrate ERP, Oracle custom online linking
        Public Property ERPIsOnline() As String
            Get
                Return mvarERPIsOnline
            End Get
            Set(ByVal value As String)
                mvarERPIsOnline = value
            End Set
        End Property
        Public Property ERPPath() As String
            Get
                Return mvarERPPath
            End Get
            Set(ByVal value As String)
                mvarERPPath = value
            End Set
        End Property
        Public Property ERPOnlinePath() As String
            Get
                Return mvarERPOnlinePath
            End Get
            Set(ByVal value As String)
                mvarERPOnlinePath = value
            End Set
        End Property
        Public Property PortSymbol() As String
            Get
                Return mvrPortSymbol
            End Get
            Set(ByVal value As String)
                mvrPortSymbol = value
            End Set
        End Property
        Public Property ERPSearchUsingModelCode() As Boolean
            Get
                Return mvarERPSearchUsingModelCode
            End Get
            Set(ByVal value As Boolean)
                mvarERPSearchUsingModelCode = value
            End Set
        End Property

        Public Property ERPColumnName() As String
            Get
                Return mvarERPColumnName
            End Get
            Set(ByVal value As String)
                mvarERPColumnName = value
            End Set
        End Property
        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor to create the object before it
        ''' fills the properties.
        ''' </summary>
        Public Sub New()

        End Sub
    End Class
#End Region

    ''' <summary>
    ''' Writes the whole in-memory PathConfiguration over Config.xml, resolving the path afresh.
    ''' Errors are shown with a localized prefix and not rethrown, so the property setters never
    ''' fail on I/O. Each instance keeps the copy it loaded when it was created, so a save from one
    ''' instance replaces values saved meanwhile through another.
    ''' </summary>
    Private Sub SaveConfigFile()
        Dim ObjResMang As New VestLocalization.ResManager
        Try
            Dim objWrite As System.IO.StreamWriter
            Dim strPath As String
            strPath = ConfigFile
            Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(PathConfig))
            objWrite = New System.IO.StreamWriter(strPath)
            ser.Serialize(objWrite, PathConfiguration)
            objWrite.Close()
            ser = Nothing
            objWrite = Nothing
        Catch ex As Exception
            MsgBox(ObjResMang.GetString("ErrorMsg") & "! " & ex.Message)
        End Try
        ObjResMang = Nothing
    End Sub
#End Region
    ''' <summary>
    ''' Per-instance configuration state. It is loaded by ReadConfig in the constructor and written
    ''' back by SaveConfigFile after every setter.
    ''' </summary>
    Private PathConfiguration As PathConfig
    ''' <summary>
    ''' Acts only when there is a single screen, and then only when the form's left edge is
    ''' off-screen or its right edge passes the screen width; the vertical position is not checked.
    ''' The form is then centred. For a 1920 by 1080 screen and a 400 by 300 form at X 1700, it
    ''' moves to 760, 390.
    ''' </summary>
    Public Shared Sub GetFormLocationAsPerScreen(ByVal OForm As System.Windows.Forms.Form)
        Dim OLocation As System.Drawing.Point
        OLocation = OForm.Location
        If System.Windows.Forms.Screen.AllScreens.Length = 1 Then
            If OLocation.X > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width Or OLocation.X < 0 Or (OLocation.X + OForm.Width) > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width Then
                Dim xPos As Integer = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 2) - (OForm.Width / 2)
                Dim yPos As Integer = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height / 2) - (OForm.Height / 2)
                OForm.StartPosition = System.Windows.Forms.FormStartPosition.Manual
                OForm.Left = xPos
                OForm.Top = yPos
            End If
        End If
    End Sub
End Class
