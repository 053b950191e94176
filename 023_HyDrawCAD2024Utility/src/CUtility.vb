' Holds the add-in's per-machine configuration and its settings plumbing. A serializable
' PathConfig, loaded from Config.xml when the class is constructed, backs most properties, and
' most setters write the whole object straight back through SaveConfigFile. Every settings file
' location derives from LocalSettingsPath. That property uses the shared common-data folder when
' it is writable; otherwise it seeds a per-user folder, and in both cases it caches the choice in
' MUtility.AppLocalSettingsPath. Drawing-level data is kept as Xrecords in the extension
' dictionary of the drawing's named objects dictionary. Settings and component-code XML are stored
' as 127-byte binary chunks, while item, hose and ISO counters are single text values that
' GetNewItemID reads back and advances. The shared helpers that create a CUtility therefore read
' the configuration from disk each time.
Imports System.IO
Imports System.Security
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports VestLocalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Drawing
Imports Autodesk.AutoCAD.Geometry
Imports System.Reflection
Imports System.Globalization
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.Xml
Imports System.Text

''' <summary>
''' Fixed COM identifiers for the class, its interface and its events; changing any of them breaks
''' clients registered against the current values.
''' </summary>
<ComClass(CUtility.ClassId, CUtility.InterfaceId, CUtility.EventsId)>
Public Class CUtility
    Public Const ClassId As String = "1CE9D3C5-41FE-439D-8A1E-3E8E0E0328E7"
    Public Const InterfaceId As String = "77891DAC-724E-4E3B-9B62-8059BDEB2FB5"
    Public Const EventsId As String = "D6BA2B04-1080-4931-BB89-597BEC462A53"

    Private mvarApplicationType As String
    Private mvarLockLicenseFileName As String
    Private mvarLockIsStandAlone As String
    Private mvarLockLicenseFilePath As String
    Private mvarLockComputerName As String
    Private mvarLockHyDrawFeatureName As String
    Private mvarLockHyDrawVersion As String
    Private mvarEmailAddressProductActivate As String
    Private mvarHyDrawPaymentPage As String
    Private PathConfiguration As PathConfig
    Const TotalSymbolsAllowedIndemo As Integer = 10
    Const TotalComponentsAllowedIndemo As Integer = 5
    Public Enum EnumDrawingLengthUnit
        kInch = 1
        kMm = 2
    End Enum

    ''' <summary>
    ''' Shared Graphics created from the first form or control passed to
    ''' ChangeDimValueAccordingToDPI and reused by every later call, so the DPI of that first
    ''' surface is the one both overloads keep using for the life of the process.
    ''' </summary>
    Public Shared gph As Graphics

    ''' <summary>
    ''' Reads the active drawing's settings through ReadDataFromActiveDocument, which may also embed
    ''' settings into a drawing that has none; any unit other than inches, including an unset value,
    ''' maps to kMm.
    ''' </summary>
    Function GetDrawingUnitLength() As EnumDrawingLengthUnit
        Dim oDocModel As Settings
        oDocModel = ReadDataFromActiveDocument()
        If oDocModel.GetUnitLength = Settings.UnitLength.kINCH Then
            Return EnumDrawingLengthUnit.kInch
        Else
            Return EnumDrawingLengthUnit.kMm
        End If
    End Function

    Function HyDrawEvalVersionSymbolsLimitExceeded(ByVal acDoc As Object) As Boolean
        If IsRelease = True Then
            Return False
        End If
        Return False
    End Function

    Public ReadOnly Property HyDrawPaymentPage() As String
        Get
            Return "http://www.fluxon.example/HyDrawA500Buy.asp"
        End Get
    End Property

    Public ReadOnly Property EmailAddressProductActivate() As String
        Get
            Return "Support@fluxon.example"
        End Get
    End Property
    Public ReadOnly Property LockHyDrawVersion() As String
        Get
            Return "CAD 2024"
        End Get
    End Property
    Public ReadOnly Property LockHyDrawFeatureName() As String
        Get
            Return "HyDrawCAD2024"
        End Get
    End Property

    ''' <summary>
    ''' Setters like this one change the in-memory PathConfig and then rewrite the whole Config.xml
    ''' at once, so each assignment costs a disk write and also saves any other pending in-memory
    ''' changes.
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
    ''' Built from GlobalSettingsPath, so it always points under the shared common application data
    ''' folder, never the per-user fallback that LocalSettingsPath may choose.
    ''' </summary>
    Public ReadOnly Property LockLicenseFilePath() As String
        Get
            Return GlobalSettingsPath & "\LicCode"
        End Get
    End Property
    ''' <summary>
    ''' Like the other settings file names, this goes through LocalSettingsPath, so the first read
    ''' in a process may create and seed the per-user folder as a side effect.
    ''' </summary>
    Public ReadOnly Property DispSettingsFile() As String
        Get
            Return LocalSettingsPath & "\DisplaySettings.xml"
        End Get
    End Property

    Public ReadOnly Property SearchSettingsFile() As String
        Get
            Return LocalSettingsPath & "\SearchSettings.xml"
        End Get
    End Property

    Public ReadOnly Property SearchCriteriaSettingsFile() As String
        Get
            Return LocalSettingsPath & "\SearchCriteriaSettings.xml"
        End Get
    End Property


    ''' <summary>
    ''' Common application data folder plus the trimmed company and product names, e.g.
    ''' &lt;CommonAppData&gt;\Company\Product. Nothing is created here, and LocalSettingsPath treats
    ''' a failed write into this folder as the signal to fall back to a per-user one.
    ''' </summary>
    Public ReadOnly Property GlobalSettingsPath() As String
        Get
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & ComName.Trim() & "\" & ProductName.Trim()
        End Get
    End Property

    ''' <summary>
    ''' Registry key text in the form release\name-code. GetProductDetails uses this IT variant for
    ''' every culture except en-US, taking the code after the hyphen and the four characters after
    ''' the first R.
    ''' </summary>
    Public Shared ReadOnly Property CurrentRegistryKeyIT As String
        Get
            Return "R2024\HyDraw-7101:410"
        End Get
    End Property
    Public Shared ReadOnly Property CurrentRegistryKeyEN As String
        Get
            Return "R2024\HyDraw-7101:409"
        End Get
    End Property
    Public Shared ReadOnly Property PreviousRegistryKeyEN As String
        Get
            Return "R2022\HyDraw-5101:409"
        End Get
    End Property
    Public Shared ReadOnly Property PreviousRegistryKeyIT As String
        Get
            Return "R2022\HyDraw-5101:410"
        End Get
    End Property
    Shared Sub FileIOPermissionAttributeDemo()
        Try
            PermitOnlyMethod()
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Scales a pixel value by the horizontal DPI relative to the 96-DPI baseline. At 144 DPI the
    ''' factor is 1.5, so 10 becomes 15. A null form returns the value unchanged, and the Graphics
    ''' is created only once and then cached in gph.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As System.Windows.Forms.Form) As Double
        Try
            If Not (CurrentForm Is Nothing) Then
                If (gph Is Nothing) Then
                    gph = CurrentForm.CreateGraphics
                End If
                Dim sx As Double = gph.DpiX / 96.0F
                Return Value * sx
            Else
                Return Value
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Same scaling as the Form overload and shares the cached Graphics, so whichever overload runs
    ''' first fixes the DPI that both use afterwards.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As System.Windows.Forms.Control) As Double
        Try
            If Not (oControl Is Nothing) Then
                If (gph Is Nothing) Then
                    gph = oControl.CreateGraphics
                End If
                Dim sx As Double = gph.DpiX / 96.0F
                Return Value * sx
            Else
                Return Value
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Delegates image rescaling to HighDpiHelper and swallows any error, so callers such as
    ''' GetFormLocationAsPerScreen never see a failure from it.
    ''' </summary>
    Public Shared Function SetImageScaling(ByVal CurrentForm As System.Windows.Forms.Form) As Double
        Try
            HighDpiHelper.AdjustControlImagesDpiScale(CurrentForm)
        Catch ex As Exception

        End Try

    End Function
    Public Shared Function SetImageScaling(ByVal ControlCol As System.Windows.Forms.Control.ControlCollection) As Double
        Try
            HighDpiHelper.AdjustControlImagesDpiScale(ControlCol)
        Catch ex As Exception

        End Try

    End Function

    <FileIOPermissionAttribute(SecurityAction.PermitOnly, Read:="C:\"), _
     FileIOPermissionAttribute(SecurityAction.PermitOnly, PathDiscovery:="C:\Documents and Settings\All Users"), _
     FileIOPermissionAttribute(SecurityAction.PermitOnly, Append:="C:\Documents and Settings\All Users\Application Data"), _
     FileIOPermissionAttribute(SecurityAction.PermitOnly, Write:="C:\Documents and Settings\All Users\Application Data\Fluxon"), _
     FileIOPermissionAttribute(SecurityAction.PermitOnly, All:="C:\Documents and Settings\All Users\Application Data\Fluxon\HyDraw CAD2020")> _
    Public Shared Sub PermitOnlyMethod()
        Dim rMan As New ResManager
        MsgBox(rMan.GetString("PermitonlyTheWritePermissionFor") & "  " & vbLf & vbTab & "C:\Documents and Settings\All Users\Application Data\Fluxon.")
        MsgBox(rMan.GetString("PermitonlyTheAllPermissionFor") & "  " & vbLf & vbTab & "C:\Documents and Settings\All Users\Application Data\Fluxon.")
        'WRITE permission
        PermitOnlyTestMethod()
        rMan = Nothing
    End Sub
    Public Shared Sub PermitOnlyTestMethod()
        Try
            Dim set1 As New PermissionSet(PermissionState.None)
            ' Specify the path to a directory, and set 
            ' FilePermission for that directory to Write. 
            Dim ProductPath As String = 35 & "\" & "Fluxon"
            Try
                set1.AddPermission(New FileIOPermission(FileIOPermissionAccess.Write, ProductPath))
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            ' Demanding write permission now succeeds.
            set1.Demand()
            Console.WriteLine("Demand succeeded.")
            set1.AddPermission(New FileIOPermission(FileIOPermissionAccess.Write, "C:\"))
            ' Demand for write permission to C:\. 
            set1.Demand()
        Catch e As Exception
            MsgBox("An exception was thrown because of a write demand: " & e.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Resolved once and cached in MUtility.AppLocalSettingsPath. The probe creates DocSettings.xml
    ''' in the shared folder, or empties it if it exists, and uses the shared folder when that
    ''' succeeds. Any exception, such as no write access or a missing folder, switches to a per-user
    ''' folder under ApplicationData, which is then seeded file by file before being cached.
    ''' </summary>
    Public ReadOnly Property LocalSettingsPath() As String
        Get

            If MUtility.AppLocalSettingsPath = String.Empty Then

                Dim GlobalSettingsPath As String = Me.GlobalSettingsPath
                Try
                    ' Opening a StreamWriter replaces DocSettings.xml with an empty file; here it
                    ' only tests write access, and GetDocSetting rewrites the file whenever it
                    ' reads drawing settings.
                    Dim opr As New StreamWriter(GlobalSettingsPath + "\DocSettings.xml")
                    opr.Close()
                    opr.Dispose()
                    opr = Nothing
                    MUtility.AppLocalSettingsPath = GlobalSettingsPath
                    Return GlobalSettingsPath

                Catch excp As Exception
                    ' Per-user fallback folder; Directory.CreateDirectory also creates any missing
                    ' parent folders, so a first run on a clean profile succeeds.
                    Dim LocalPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Fluxon\HyDraw CAD 2024"
                    If Not Directory.Exists(LocalPath) Then
                        Directory.CreateDirectory(LocalPath)
                    End If

                    ' Each seeding step keeps an existing local file, else copies the shared one,
                    ' else writes the embedded default. An existing local file is therefore never
                    ' overwritten by this code, so user edits survive later runs.
                    If CopyFileToLocal("Config.xml", LocalPath, GlobalSettingsPath) = False Then
                        File.WriteAllText(LocalPath + "\Config.xml", My.Resources.Config)
                    End If

                    Dim rMan As New ResManager

                    ' The culture picks between the Italian embedded defaults and the standard
                    ' ones. The choice matters only for files present neither locally nor in the
                    ' shared folder, because CopyFileToLocal wins whenever it can.
                    If rMan.GetCurrentCulture().ToString = "it-IT" Then
                        If CopyFileToLocal("HyDrawUnits.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\HyDrawUnits.xml", My.Resources.HyDrawUnits_IT)
                        End If
                        If CopyFileToLocal("ListsSettings.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\ListsSettings.xml", My.Resources.ListsSettings_IT)
                        End If

                        If CopyFileToLocal("Settings.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\Settings.xml", My.Resources.Settings_IT)
                        End If

                        If CopyFileToLocal("ConnectionLineProperty.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\ConnectionLineProperty.xml", My.Resources.ConnectionLineProperty_IT)
                        End If

                        If CopyFileToLocal("DisplaySettings.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\DisplaySettings.xml", My.Resources.DisplaySettings_IT)
                        End If

                        If CopyFileToLocal("UnitCategories.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\UnitCategories.xml", My.Resources.UnitCategories_IT)
                        End If
                        If CopyFileToLocal("UnitConversion.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\UnitConversion.xml", My.Resources.UnitConversion_IT)
                        End If
                        If CopyFileToLocal("Units.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\Units.xml", My.Resources.Units_IT)
                        End If
                        If CopyFileToLocal("SearchCriteriaSettings.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\SearchCriteriaSettings.xml", My.Resources.SearchCriteriaSettings_IT)
                        End If

                    Else
                        If CopyFileToLocal("HyDrawUnits.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\HyDrawUnits.xml", My.Resources.HyDrawUnits)
                        End If
                        If CopyFileToLocal("ListsSettings.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\ListsSettings.xml", My.Resources.ListsSettings)
                        End If

                        If CopyFileToLocal("Settings.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\Settings.xml", My.Resources.Settings)
                        End If

                        If CopyFileToLocal("ConnectionLineProperty.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\ConnectionLineProperty.xml", My.Resources.ConnectionLineProperty)
                        End If

                        If CopyFileToLocal("DisplaySettings.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\DisplaySettings.xml", My.Resources.DisplaySettings)
                        End If

                        If CopyFileToLocal("UnitCategories.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\UnitCategories.xml", My.Resources.UnitCategories)
                        End If
                        If CopyFileToLocal("UnitConversion.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\UnitConversion.xml", My.Resources.UnitConversion)
                        End If
                        If CopyFileToLocal("Units.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\Units.xml", My.Resources.Units)
                        End If

                        If CopyFileToLocal("SearchCriteriaSettings.xml", LocalPath, GlobalSettingsPath) = False Then
                            File.WriteAllText(LocalPath + "\SearchCriteriaSettings.xml", My.Resources.SearchCriteriaSettings)
                        End If
                    End If

                    rMan = Nothing
                    ' Proxy and online-access defaults do not depend on culture, so they are
                    ' seeded after the culture branch for every language.
                    If CopyFileToLocal("ProxySettings.dat", LocalPath, GlobalSettingsPath) = False Then
                        File.WriteAllText(LocalPath + "\ProxySettings.dat", My.Resources.ProxySettings)
                    End If

                    If CopyFileToLocal("OnlineDataAccessSettings.xml", LocalPath, GlobalSettingsPath) = False Then
                        File.WriteAllText(LocalPath + "\OnlineDataAccessSettings.xml", My.Resources.OnlineDataAccessSettings)
                    End If

                    ' Caching the fallback here means later calls return it directly without
                    ' probing again or reseeding, and GetDocSetting and SaveDocSetting also build
                    ' their file paths from this cached value.
                    MUtility.AppLocalSettingsPath = LocalPath
                    Return LocalPath

                End Try
            Else
                Return MUtility.AppLocalSettingsPath
            End If

        End Get
    End Property
    ''' <summary>
    ''' Returns True when the local file already exists or the copy from CommonPath succeeds. It
    ''' returns False when neither file exists or the copy throws, which tells LocalSettingsPath to
    ''' write the embedded default instead.
    ''' </summary>
    Private Function CopyFileToLocal(ByVal FileName As String, ByVal LocalPath As String, ByVal CommonPath As String) As Boolean
        Try
            If Not File.Exists(LocalPath + "\" + FileName) Then
                If File.Exists(CommonPath + "\" + FileName) Then
                    File.Copy(CommonPath + "\" + FileName, LocalPath + "\" + FileName)
                    Return True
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
        Set(ByVal value As Boolean)
            PathConfiguration.IsSettingsMigrated = value
            SaveConfigFile()
        End Set
    End Property
    Public ReadOnly Property ListsSettingsFile() As String
        Get
            Return LocalSettingsPath & "\ListsSettings.xml"
        End Get
    End Property
    Public ReadOnly Property PortsLsitSettingsFile() As String
        Get
            Return LocalSettingsPath & "\PortListSettings.xml"
        End Get
    End Property
    Public ReadOnly Property ConfigFile() As String
        Get
            Return LocalSettingsPath & "\Config.xml"
        End Get
    End Property
    Public ReadOnly Property SettingsFile() As String
        Get
            Return LocalSettingsPath & "\Settings.xml"
        End Get
    End Property
    Public Property LockServerPort() As String
        Get
            Return PathConfiguration.LockServerPort
        End Get
        Set(ByVal value As String)
            PathConfiguration.LockServerPort = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' PathConfig stores the flag as an integer. Its text form "1" reads as True and "0" as False,
    ''' and any other value or an error reads as True, which matches the PathConfig default of 1.
    ''' </summary>
    Public Property LockIsStandAlone() As Boolean
        Get
            Try
                Dim StandAloneValue As String = PathConfiguration.LockIsStandAlone
                If Trim(StandAloneValue) = "1" Then Return True
                If Trim(StandAloneValue) = "0" Then Return False
            Catch ex As Exception
                Return True
            End Try
            Return True
        End Get
        Set(ByVal value As Boolean)
            Dim IsStandAlone As String
            If value = True Then
                IsStandAlone = "1"
            Else
                IsStandAlone = "0"
            End If
            PathConfiguration.LockIsStandAlone = IsStandAlone
            SaveConfigFile()
        End Set
    End Property

    ''' <summary>
    ''' In SQL mode the permission lives in SQLEnableLibraryModification instead of the file-library
    ''' flag, for both reading and writing; the setter saves Config.xml either way.
    ''' </summary>
    Public Property IsLocalDataPermission() As Boolean
        Get
            If PathConfiguration.UseSQLLibrary = True Then
                Return PathConfiguration.SQLEnableLibraryModification
            Else
                Return PathConfiguration.IsLocalDataPermission
            End If
        End Get
        Set(ByVal value As Boolean)
            If PathConfiguration.UseSQLLibrary = True Then
                PathConfiguration.SQLEnableLibraryModification = value
            Else
                PathConfiguration.IsLocalDataPermission = value
            End If

            SaveConfigFile()
        End Set
    End Property
    Public Property IsCorporateDataPermission() As Boolean
        Get
            Return PathConfiguration.IsCorporateDataPermission
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.IsCorporateDataPermission = value
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' Switching between local and corporate data copies the matching three stored paths into the
    ''' active data, symbol and subsystem paths. Edits made directly to the active paths are
    ''' therefore replaced on every switch.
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

    Public ReadOnly Property ComName() As String
        Get
            Return "Fluxon"
        End Get
    End Property
    Public ReadOnly Property OEMVersion() As String
        Get
            Return "R2024"
        End Get
    End Property

    Public ReadOnly Property ProductName() As String
        Get
            Return "HyDraw CAD 2024"
        End Get
    End Property
    Public ReadOnly Property ProductVersion() As String
        Get
            Return "CAD 2024 R"
        End Get
    End Property
    Public ReadOnly Property ProductBuildVersion() As String
        Get
            Return "2024.0.0.1"
        End Get
    End Property
    Public ReadOnly Property IsRelease() As Boolean
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property CompanyName() As String
        Get
            Return "Fluxon, Inc."
        End Get
    End Property
    Public ReadOnly Property CopyRightInfo() As String
        Get
            Return "2023 Fluxon, Inc."
        End Get
    End Property

    Public ReadOnly Property LibraryName() As String
        Get
            Return "HyDrawData.mdb"
        End Get
    End Property
    Public ReadOnly Property SQLProvider() As String
        Get
            Return "SQLOLEDB"
        End Get
    End Property
    Public ReadOnly Property AccessProvider() As String
        Get
            Return "Microsoft.ACE.OLEDB.16.0; OLE DB Services = -4"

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
    ''' The stored text is what SavePassword produced and the getter turns it back with
    ''' ReadPassword, so anything written to PathConfig.QMPassword by other means must already be in
    ''' that form.
    ''' </summary>
    Public Property QMPassword() As String
        Get
            Dim RetValue As String = ReadPassword(PathConfiguration.QMPassword)
            Return RetValue
        End Get

        Set(ByVal value As String)
            Dim pwd As String = SavePassword(value)
            PathConfiguration.QMPassword = pwd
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

    ''' <summary>
    ''' Getter and setter differ: in SQL mode the getter returns the SQL server name, but the setter
    ''' always writes the file-library path and never the server name.
    ''' </summary>
    Public Property DataPath() As String
        Get
            If Me.UseSQLLibrary = True Then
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
    ''' Unlike DataPath, both directions follow UseSQLLibrary, so in SQL mode the value read and
    ''' written is the SQL symbol library name rather than a folder.
    ''' </summary>
    Public Property SymbolLibraryPath() As String
        Get
            If Me.UseSQLLibrary = True Then
                Return PathConfiguration.SQLSymbolLibrary
            Else
                Return PathConfiguration.SymbolLibraryPath
            End If

        End Get
        Set(ByVal value As String)
            If Me.UseSQLLibrary = True Then
                PathConfiguration.SQLSymbolLibrary = value
            Else
                PathConfiguration.SymbolLibraryPath = value
            End If
            SaveConfigFile()
        End Set
    End Property

    Public Property IsNewlyInstalled() As Boolean
        Get
            Return PathConfiguration.IsNewlyInstalled
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.IsNewlyInstalled = value
            SaveConfigFile()
        End Set
    End Property

    Public Property SubSystemDataPath() As String
        Get
            ' The initial value is replaced in both branches below; SQL mode yields the SQL
            ' subsystem library name and file mode the subsystem folder.
            Dim RetPath As String = PathConfiguration.SubSystemDataPath
            If Me.UseSQLLibrary = True Then
                RetPath = PathConfiguration.SQLSubSystemLibrary
            Else
                RetPath = PathConfiguration.SubSystemDataPath
            End If
            Return RetPath
        End Get
        Set(ByVal value As String)
            If Me.UseSQLLibrary = True Then
                PathConfiguration.SQLSubSystemLibrary = value
            Else
                PathConfiguration.SubSystemDataPath = value
            End If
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
        Set(ByVal value As String)
            PathConfiguration.PortSymbol = value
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
        Set(ByVal value As String)
            PathConfiguration.ProductSerialNumber = value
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

    Public ReadOnly Property CheckWindow11() As Boolean
        Get
            Return CheckIfWindows11()
        End Get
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
    ''' Checks blank paths first and existence second. In SQL mode DataPath holds the server name,
    ''' so a blank one returns True at once, and a non-blank one that is not a folder returns True
    ''' once the other two paths are non-blank. In file mode all three must be non-blank existing
    ''' folders and DataPath must contain the LibraryName database file.
    ''' </summary>
    Public Function IsValidLibraryPaths() As Boolean
        If Me.DataPath Is Nothing OrElse Me.DataPath.Trim() = String.Empty Then
            If Me.UseSQLLibrary = True Then
                Return True
            Else
                Return False
            End If
        ElseIf Me.SymbolLibraryPath Is Nothing OrElse Me.SymbolLibraryPath.Trim() = String.Empty Then
            Return False
        ElseIf Me.SubSystemDataPath Is Nothing OrElse Me.SubSystemDataPath.Trim() = String.Empty Then
            Return False
        Else
            If Directory.Exists(DataPath) = False Then
                If Me.UseSQLLibrary = True Then
                    Return True
                Else
                    Return False
                End If
            ElseIf Directory.Exists(SymbolLibraryPath) = False Then
                Return False
            ElseIf Directory.Exists(SubSystemDataPath) = False Then
                Return False
            Else
                Dim ComponentMdb As String = DataPath & "\" & LibraryName
                If System.IO.File.Exists(ComponentMdb) = False Then
                    Return False
                End If
                Return True
            End If
        End If

    End Function

    Function IsFileExist(ByVal FilePath As String) As Boolean
        Return File.Exists(FilePath)
    End Function
    Function IsFolderExist(ByVal folderPath As String) As Boolean
        Return Directory.Exists(folderPath)
    End Function
    ''' <summary>
    ''' Drops trailing backslashes one at a time by recursion, e.g. C:\Data\\ becomes C:\Data. A
    ''' path without a trailing backslash is returned unchanged.
    ''' </summary>
    Function UnqualifyPath(ByVal strPath As String) As String
        ' if the path is fully qualified, extract the data path
        If Right(strPath, 1) = "\" Then
            Dim [then] As String = Left(strPath, Len(strPath) - 1)
            Return Me.UnqualifyPath([then])
        End If
        Return strPath
    End Function
    ''' <summary>
    ''' Doubles embedded single quotes and wraps the result in single quotes, the form SQL string
    ''' literals expect; e.g. it's becomes 'it''s'.
    ''' </summary>
    Function AddQuotes(ByVal strVal As String) As String
        'add leading & trailing single quotes and replace embedded single quotes with double
        Return "'" & Replace(strVal, "'", "''") & "'"
    End Function
    ''' <summary>
    ''' Loads PathConfiguration from UserSpecifiedPath when that file exists, else from ConfigFile;
    ''' every property backed by PathConfiguration depends on this having run.
    ''' </summary>
    Public Sub New(ByVal UserSpecifiedPath As String)
        ReadConfig(UserSpecifiedPath)
    End Sub

    ''' <summary>
    ''' Loads from ConfigFile, which resolves LocalSettingsPath and may seed the per-user folder on
    ''' first use in the process.
    ''' </summary>
    Public Sub New()
        ReadConfig()
    End Sub
    ''' <summary>
    ''' Returns the text after the last backslash, e.g. C:\a\b.txt gives b.txt. A path with no
    ''' backslash is returned whole, and blank input gives an empty string.
    ''' </summary>
    Function GetFileName(ByVal FilePath As String) As String
        Dim result As Object
        Dim searchArr As Object
        Dim FileName As String = String.Empty
        If Trim(FilePath) = "" Then
            GetFileName = ""
            Exit Function
        End If
        searchArr = Split(FilePath, "\")
        result = searchArr(UBound(searchArr))
        GetFileName = result
    End Function

    ''' <summary>
    ''' Cuts off whatever GetFileExt reports, e.g. b.txt gives b and a.b.c gives a.b; a name with no
    ''' dot is returned whole.
    ''' </summary>
    Function GetFileNameWithOutExt(ByVal FileName As String) As String
        If Trim(FileName) = "" Then
            GetFileNameWithOutExt = ""
            Exit Function
        End If
        Dim result As Object
        Dim Ext As String = GetFileExt(FileName)
        result = Left(FileName, Len(FileName) - Len(Ext))
        GetFileNameWithOutExt = result
    End Function
    ''' <summary>
    ''' Rebuilds the folder part with a trailing backslash. When the file name starts with Custom_
    ''' and the folder two levels up is not named Custom, the parent folder is moved under a Custom
    ''' folder, so C:\Lib\Valve\Custom_1.dwg gives C:\Lib\Custom\Valve\. For
    ''' C:\Lib\Custom\Valve\Custom_1.dwg the folder is returned unchanged.
    ''' </summary>
    Function GetFolderPath(ByVal FilePath As String) As String
        If Trim(FilePath) = "" Then
            GetFolderPath = ""
            Exit Function
        End If
        Dim searchArr() As String
        Dim index As Int16
        Dim path As String
        searchArr = Split(FilePath, "\")
        path = ""
        For index = 0 To UBound(searchArr) - 1

            path = path & searchArr(index) & "\"

        Next
        ' Requiring more than two parts keeps the Length - 3 index below at zero or more.
        If searchArr.Length > 2 AndAlso searchArr(searchArr.Length - 1).StartsWith("Custom_") Then

            If searchArr(searchArr.Length - 3).ToUpperInvariant = "CUSTOM" Then
                Return path
            Else
                ' Replace removes every occurrence of the parent folder name followed by a
                ' backslash anywhere in the path, not only the last one.
                path = path.Replace(searchArr(searchArr.Length - 2) & "\", "")
                Return path & "Custom\" & searchArr(searchArr.Length - 2) & "\"
            End If
        Else
            Return path
        End If
    End Function
    ''' <summary>
    ''' Returns the text after the last dot with the dot restored, e.g. a.b.c gives .c, and a name
    ''' with no dot gives an empty string. Dots in folder names count too, so C:\v1.2\file gives
    ''' .2\file.
    ''' </summary>
    Function GetFileExt(ByVal FileName As String) As String
        If Trim(FileName) = "" Then
            GetFileExt = ""
            Exit Function
        End If
        Dim result As Object
        Dim searchArr As Object
        searchArr = Split(FileName, ".")
        If UBound(searchArr) > 0 Then
            result = "." & searchArr(UBound(searchArr))
            GetFileExt = result
        Else
            GetFileExt = ""
        End If
    End Function
    ''' <summary>
    ''' Database nulls become an empty string; every other value is converted with CStr.
    ''' </summary>
    Function isNullThenBlank(ByVal strVal As Object) As String
        If IsDBNull(strVal) Then isNullThenBlank = "" Else isNullThenBlank = CStr(strVal)
    End Function
    ''' <summary>
    ''' Formats with en-US number rules so the decimal separator is always a dot; e.g. 1234.5 gives
    ''' 1234.5 even when the current culture is Italian.
    ''' </summary>
    Public Function ConvertToEnUSLocale(ByVal strVal As Double) As String
        Dim myCultureInfoEN As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")
        Return strVal.ToString(myCultureInfoEN.NumberFormat)
    End Function

    Public Function ConvertToCurrentLocale(ByVal strVal As String) As Double
        Dim culture As CultureInfo
        Dim RetValue As String
        culture = CultureInfo.CurrentCulture
        RetValue = Val(strVal).ToString(culture.NumberFormat)
        Return RetValue
    End Function

    ''' <summary>
    ''' Windows 11 reports a CurrentBuild of 22000 or higher. A missing key, or a value that cannot
    ''' be parsed, leaves the function's default result of False.
    ''' </summary>
    Public Function CheckIfWindows11() As Boolean
        Try
            Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            If Not key Is Nothing Then
                Dim BuildVer = CStr(key.GetValue("CurrentBuild"))
                Dim intBuildVer = Integer.Parse(BuildVer)
                Return intBuildVer >= 22000
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' If reading with the active document fails, the error is shown and the settings are read
    ''' again without a document, which returns only the application-level settings.
    ''' </summary>
    Function ReadDataFromActiveDocument() As Settings
        Dim Doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oSettings As Settings = Nothing
        Try
            oSettings = ReadData(Doc)
        Catch ex As Exception
            MsgBox(ex.Message)
            oSettings = ReadData(Nothing)
        End Try
        Return oSettings

    End Function

    ''' <summary>
    ''' Builds a drawing's settings in three stages: the local Settings.xml, or defaults if it
    ''' cannot be read; then the drawing's stored copy; then an overlay. Without a document the
    ''' application settings are returned. When the drawing has no stored copy, the current
    ''' Settings.xml is embedded in it and the solenoid layers are set. Otherwise the stored copy is
    ''' returned with a fixed list of fields taken from the application file.
    ''' </summary>
    Public Shared Function ReadData(ByVal Doc As Document) As Settings
        Dim mSetting As Settings = Nothing
        Dim AppSetting As Settings = Nothing

        Dim Util As New CUtility

        Dim serializer As New XmlSerializer(GetType(Settings))
        Dim SettingsFile As String = Util.SettingsFile

        Try
            'Pass the file path and the file stream to the Deserialize.
            Using fStream As New StreamReader(SettingsFile)
                AppSetting = CType(serializer.Deserialize(fStream), Settings)
            End Using
            serializer = Nothing
        Catch
            AppSetting = New Settings
        End Try
        ' Applied before the document check, so ShowDesignNote is always True whatever the file
        ' holds, and PortSymbol always comes from Config.xml rather than Settings.xml.
        AppSetting.ShowDesignNote = True
        AppSetting.PortSymbol = Util.PortSymbol
        If Doc Is Nothing Then
            Try

                If Not AppSetting.TitleBlockPath Is Nothing Then

                End If

            Catch ex As Exception

            End Try


            Return AppSetting
        End If
        Try
            mSetting = GetDocSetting(Doc)
        Catch

        End Try

        If mSetting Is Nothing Then
            Try
                ' SaveDocSetting reads Settings.xml from disk, so the drawing receives the file's
                ' current contents; the solenoid layers are switched only for drawings seeing
                ' settings for the first time.
                SaveDocSetting(AppSetting, Doc)
                SetSolenoidLayerVisibility(AppSetting, Doc)
            Catch ex As Exception

            End Try

            Return AppSetting
        Else
            ' Fields copied here always follow the application file rather than the drawing; any
            ' field not listed keeps the drawing's own stored value.
            mSetting.PropertyManagerLoadAtStartup = AppSetting.PropertyManagerLoadAtStartup
            mSetting.ExplorerLoadAtStartup = AppSetting.ExplorerLoadAtStartup
            mSetting.ISOElementLoadAtStartup = AppSetting.ISOElementLoadAtStartup
            mSetting.IsManualConnection = AppSetting.IsManualConnection
            mSetting.GaugePortType = AppSetting.GaugePortType
            mSetting.GaugePortSize = AppSetting.GaugePortSize
            mSetting.GaugePortPrefix = AppSetting.GaugePortPrefix
            mSetting.GaugeOpenPortShapeName = AppSetting.GaugeOpenPortShapeName
            mSetting.GaugeClosePortShapeName = AppSetting.GaugeClosePortShapeName
            mSetting.PortDistanceIN = AppSetting.PortDistanceIN
            mSetting.ConnectionDistanceIN = AppSetting.ConnectionDistanceIN
            mSetting.PortDistanceMM = AppSetting.PortDistanceMM
            mSetting.ConnectionDistanceMM = AppSetting.ConnectionDistanceMM
            mSetting.TitleBlockName = AppSetting.TitleBlockName
            mSetting.TitleBlockPath = AppSetting.TitleBlockPath
            mSetting.TitleBoderName = AppSetting.TitleBoderName
            mSetting.TitleInchSize = AppSetting.TitleInchSize
            mSetting.TitleMMSize = AppSetting.TitleMMSize
            mSetting.OrificeDiscShapeName = AppSetting.OrificeDiscShapeName
            mSetting.OrificePortDiscShapeName = AppSetting.OrificePortDiscShapeName
            mSetting.UseCommandLine = AppSetting.UseCommandLine
            mSetting.DefaultPortShapeName = AppSetting.DefaultPortShapeName
            Try
                mSetting.PortSymbol = Util.PortSymbol
            Catch ex As Exception

            End Try
            Return mSetting
        End If
    End Function


    ''' <summary>
    ''' Same flow as ReadData, but the base settings come from the embedded Settings resource (the
    ''' Italian one for it-IT) and the config from the embedded Config resource, so the user's files
    ''' are not consulted for them. The overlay is shorter than ReadData's: ISOElementLoadAtStartup,
    ''' UseCommandLine and DefaultPortShapeName keep the drawing's values.
    ''' </summary>
    Public Shared Function ReadDefaultData(ByVal Doc As Document) As Settings
        Dim mSetting As Settings = Nothing
        Dim AppSetting As Settings = Nothing

        Dim Util As New CUtility
        ' Replaces the configuration loaded by the constructor with the embedded default, so the
        ' PortSymbol applied below is the default one.
        Util.ReadDefaultConfig()
        Dim serializer As New XmlSerializer(GetType(Settings))
        Dim fStream As IO.Stream
        Dim rMan As New ResManager

        If rMan.GetCurrentCulture().ToString = "it-IT" Then
            ' Embedded resource names carry the assembly's root namespace. The Italian settings
            ' are used only for it-IT, and every other culture gets the standard file.
            fStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("HyDrawCAD2024_Utility.Settings_IT.xml")
        Else
            fStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("HyDrawCAD2024_Utility.Settings.xml")
        End If
        rMan = Nothing
        Try
            AppSetting = CType(serializer.Deserialize(fStream), Settings)

            fStream.Close()
            fStream = Nothing
            serializer = Nothing
        Catch
            AppSetting = New Settings
        End Try
        AppSetting.ShowDesignNote = True
        AppSetting.PortSymbol = Util.PortSymbol
        If Doc Is Nothing Then
            Try

                If Not AppSetting.TitleBlockPath Is Nothing Then

                End If

            Catch ex As Exception

            End Try


            Return AppSetting
        End If
        Try
            mSetting = GetDocSetting(Doc)
        Catch

        End Try

        If mSetting Is Nothing Then
            Try
                ' SaveDocSetting embeds Settings.xml from disk, so a drawing without stored
                ' settings receives the user's file here, not the embedded defaults just read.
                SaveDocSetting(AppSetting, Doc)
                SetSolenoidLayerVisibility(AppSetting, Doc)
            Catch ex As Exception

            End Try

            Return AppSetting
        Else
            mSetting.PropertyManagerLoadAtStartup = AppSetting.PropertyManagerLoadAtStartup
            mSetting.ExplorerLoadAtStartup = AppSetting.ExplorerLoadAtStartup
            mSetting.IsManualConnection = AppSetting.IsManualConnection
            mSetting.GaugePortType = AppSetting.GaugePortType
            mSetting.GaugePortSize = AppSetting.GaugePortSize
            mSetting.GaugePortPrefix = AppSetting.GaugePortPrefix
            mSetting.GaugeOpenPortShapeName = AppSetting.GaugeOpenPortShapeName
            mSetting.GaugeClosePortShapeName = AppSetting.GaugeClosePortShapeName
            mSetting.PortDistanceIN = AppSetting.PortDistanceIN
            mSetting.ConnectionDistanceIN = AppSetting.ConnectionDistanceIN
            mSetting.PortDistanceMM = AppSetting.PortDistanceMM
            mSetting.ConnectionDistanceMM = AppSetting.ConnectionDistanceMM
            mSetting.TitleBlockName = AppSetting.TitleBlockName
            mSetting.TitleBlockPath = AppSetting.TitleBlockPath
            mSetting.TitleBoderName = AppSetting.TitleBoderName
            mSetting.TitleInchSize = AppSetting.TitleInchSize
            mSetting.TitleMMSize = AppSetting.TitleMMSize
            mSetting.OrificeDiscShapeName = AppSetting.OrificeDiscShapeName
            mSetting.OrificePortDiscShapeName = AppSetting.OrificePortDiscShapeName
            Try
                mSetting.PortSymbol = Util.PortSymbol
            Catch ex As Exception

            End Try
            Return mSetting
        End If
    End Function

    ''' <summary>
    ''' Order matters: Settings.xml is written first because SaveDocSetting copies that file's bytes
    ''' into the drawing. PortSymbol is also pushed into Config.xml through the property setter,
    ''' which saves the config file.
    ''' </summary>
    Public Shared Sub SaveData(ByVal obj As Settings, ByVal Doc As Document)
        Dim Util As New CUtility
        Dim serializer As New XmlSerializer(GetType(Settings))
        Dim SettingsFile As String = Util.SettingsFile

        ' Open a StreamWriter to write data.
        Dim fStream As New StreamWriter(SettingsFile)
        'Serialize the settings to the file and close the Stream.
        serializer.Serialize(fStream, obj)
        fStream.Close()
        serializer = Nothing
        fStream = Nothing
        Util.PortSymbol = obj.PortSymbol
        Util = Nothing
        If Not Doc Is Nothing Then
            SaveDocSetting(obj, Doc)
        End If

    End Sub

    ''' <summary>
    ''' Reads Config.xml from disk again instead of using PathConfiguration, so unsaved in-memory
    ''' changes do not count. In SQL mode the answer is SQLEnableLibraryModification; otherwise it
    ''' is the local or corporate permission chosen by IsLocalData. Any read failure counts as no
    ''' permission, and the warning box is skipped when LoadSetting is True.
    ''' </summary>
    Function CheckDataWritePermission(Optional ByVal LoadSetting As Boolean = False) As Boolean
        Dim RetValue As Boolean = False
        Try
            Dim PathConfiguration As New PathConfig
            Dim serializer As New XmlSerializer(GetType(PathConfig))

            Dim fStream As StreamReader


            Try
                fStream = New StreamReader(ConfigFile)

                PathConfiguration = CType(serializer.Deserialize(fStream), PathConfig)


                fStream.Close()
                If PathConfiguration.UseSQLLibrary = True Then
                    RetValue = PathConfiguration.SQLEnableLibraryModification
                Else
                    If PathConfiguration.IsLocalData Then
                        RetValue = PathConfiguration.IsLocalDataPermission
                    Else
                        RetValue = PathConfiguration.IsCorporateDataPermission
                    End If
                End If

            Catch ex As Exception
                If fStream IsNot Nothing Then fStream.Close()
            End Try

            serializer = Nothing
            fStream = Nothing

        Catch ex As Exception

        End Try

        If RetValue = False Then
            If LoadSetting = False Then
                Dim rMan As New ResManager
                MsgBox(rMan.GetString("YouDoNotHavePermissionToModifyTheLibrary") & Environment.NewLine &
                           rMan.GetString("SelectEnableLibraryModificationInTheHydrawOptionsAndTryAgain"), MsgBoxStyle.Exclamation, "HyDraw CAD")
                rMan = Nothing
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' US naming style shows the US text layer and hides the EU one; every other style does the
    ''' reverse.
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
    ''' Looks the layer up by name and sets IsOff from IsVisible. A missing layer is created yellow
    ''' with a 0.25 mm lineweight and the requested visibility. Any error aborts the transaction, so
    ''' a failed call leaves the layer table unchanged.
    ''' </summary>
    Private Shared Sub ChangeSolinoidLayer(ByVal LayerName As String, ByVal IsVisible As Boolean, ByVal Doc As Document)
        ' The document lock is taken before the transaction and released after it, as the nesting
        ' of the Using blocks ensures.
        Using DocumentLock As DocumentLock = Doc.LockDocument
            Using trans As OpenCloseTransaction = Doc.Database.TransactionManager.StartOpenCloseTransaction()
                Try
                    Dim bFlag As Boolean = False
                    Dim acLyrTbl As LayerTable = CType(trans.GetObject(Doc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
                    Dim acLyrTblRec As LayerTableRecord
                    For Each obj As ObjectId In acLyrTbl
                        Dim acLyrTblRecGet As LayerTableRecord
                        acLyrTblRecGet = trans.GetObject(obj, OpenMode.ForRead)

                        If LayerName = acLyrTblRecGet.Name Then
                            bFlag = True
                            ' UpgradeOpen switches the record to write mode just for this change,
                            ' and DowngradeOpen returns it to read mode before the loop exits.
                            acLyrTblRecGet.UpgradeOpen()
                            acLyrTblRecGet.IsOff = (Not IsVisible)
                            acLyrTblRecGet.DowngradeOpen()
                            Exit For
                        End If
                    Next
                    If bFlag = False Then
                        acLyrTbl.UpgradeOpen()
                        acLyrTblRec = New LayerTableRecord
                        acLyrTblRec.Name = LayerName
                        ' Assign the color and lineweight
                        acLyrTblRec.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Yellow)
                        acLyrTblRec.LineWeight = LineWeight.LineWeight025
                        acLyrTblRec.IsOff = (Not IsVisible)
                        acLyrTbl.Add(acLyrTblRec)
                        ' A new record must be registered with the transaction after Add, or it is
                        ' not committed with the transaction.
                        trans.AddNewlyCreatedDBObject(acLyrTblRec, True)
                        acLyrTbl.DowngradeOpen()
                    End If
                    trans.Commit()
                Catch
                    trans.Abort()
                End Try
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Wraps the text in * markers and writes each character code as 8 binary digits, e.g. A (65)
    ''' becomes 01000001, so ab yields 32 digits for *ab*. Only the last 8 digits of LongToBinary's
    ''' output, the low byte, are kept for each character.
    ''' </summary>
    Private Function SavePassword(ByVal pws As String) As String
        Dim strPWS As String = "*" & pws & "*"
        Dim strResult As String
        Try
            Dim i As Integer
            For i = 0 To strPWS.Length - 1
                Dim strBinary As String = LongToBinary(Asc(strPWS.Substring(i, 1)), True)
                strResult = strResult & strBinary.Substring(strBinary.Length - 8)
            Next
            Return strResult
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Reverses SavePassword: the digits become characters again and the text between the first and
    ''' second * is returned. An asterisk inside the password therefore ends the value early, and
    ''' stored text with no * returns Nothing.
    ''' </summary>
    Private Function ReadPassword(ByVal pws As String) As String
        Try
            Dim strHex As String
            Dim Values() As String
            strHex = ConvertBinaryToHex(pws)
            Values = strHex.Split("*"c)
            ReadPassword = Values(1)

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' ProxySettings.dat holds auth;proxy;digits. Each flag is numeric and any non-zero value
    ''' counts as True, and the digits decode to host;port;user;password*. The split limit of 4
    ''' keeps semicolons inside the password, and the text from the last * on is dropped. Any
    ''' missing part or parse error returns False, possibly after some ByRef values were already
    ''' set.
    ''' </summary>
    Public Function ReadProxySettings(ByRef host As String, ByRef port As String, ByRef username As String, ByRef password As String, ByRef IsProxyConnection As Boolean, ByRef IsAuthRequired As Boolean) As Boolean
        Dim SettingsFile As String = Me.LocalSettingsPath & "\" & "ProxySettings.dat"
        Try
            Dim Value As String
            Dim Values() As String
            Dim FStream As New StreamReader(SettingsFile)
            Value = FStream.ReadToEnd()
            FStream.Close()
            Values = Value.Split(";")
            If CDbl(Values(0)) = 0 Then
                IsAuthRequired = False
            Else
                IsAuthRequired = True
            End If
            If CDbl(Values(1)) = 0 Then
                IsProxyConnection = False
            Else
                IsProxyConnection = True
            End If
            Value = ConvertBinaryToHex(Values(2))
            Values = Value.Split(New Char() {";"c}, 4)
            host = Values(0)
            port = Values(1)
            username = Values(2)
            password = Values(3).Substring(0, Values(3).LastIndexOf("*"c))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes the format ReadProxySettings expects: two 0 or 1 flags, then host, port, user and
    ''' password joined by semicolons with a closing *, encoded as 8 binary digits per character as
    ''' in SavePassword. The file is replaced each time; the result is False if it cannot be written
    ''' and True otherwise.
    ''' </summary>
    Public Function SaveConnectionSettings(ByVal IsAuTh As Boolean, ByVal IsProxy As Boolean, ByVal Host As String, ByVal Port As String, ByVal UserName As String, ByVal Password As String)
        Dim SettingsFile As String = Me.LocalSettingsPath & "\" & "ProxySettings.dat"
        Dim pStr As String = String.Empty
        If IsAuTh Then
            pStr = pStr & 1 & ";"
        Else
            pStr = pStr & 0 & ";"
        End If
        If IsProxy Then
            pStr = pStr & 1 & ";"
        Else
            pStr = pStr & 0 & ";"
        End If
        Dim Str As String = Host & ";" & Port & ";" & UserName & ";" & Password & "*"
        Dim strResult As String = String.Empty
        Dim i As Integer
        For i = 0 To Str.Length - 1
            Dim strBinary As String = LongToBinary(Asc(Str.Substring(i, 1)), True)
            strResult = strResult & strBinary.Substring(strBinary.Length - 8)
        Next
        pStr = pStr & strResult
        Try
            Using sw As New StreamWriter(SettingsFile, False)
                ' WriteLine plus vbCrLf leaves trailing line breaks; ConvertBinaryToHex trims them
                ' before decoding.
                sw.WriteLine(pStr & vbCrLf)
                sw.Close()
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Turns each 8-digit binary group back into a character, e.g. 0100000101000010 gives AB. A
    ''' trailing group shorter than 8 digits is ignored, and on an error the characters decoded so
    ''' far are returned.
    ''' </summary>
    Private Function ConvertBinaryToHex(ByVal Str As String) As String
        Dim strBinary As String = String.Empty
        Dim strResult As String = String.Empty
        Dim i As Integer
        Str = Str.Trim()
        Try
            For i = 0 To Str.Length - 1 Step 8
                If (Str.Length - i) >= 8 Then
                    Dim strByte As String = ""
                    strByte = Str.Substring(i, 8)
                    Dim lValue As Long = BinaryToLong(strByte)
                    strResult = strResult & Chr(lValue)
                End If
            Next
        Catch ex As Exception
            Return strResult
        End Try
        ConvertBinaryToHex = strResult
    End Function
    ''' <summary>
    ''' Formats the value as 16 hex digits and expands each into 4 bits, giving 64 digits. With
    ''' separate_bytes a space goes between every 8 digits, so 65 ends in 00000000 01000001; callers
    ''' take the last 8 characters, which are the low byte.
    ''' </summary>
    Private Function LongToBinary(ByVal long_value As Long, Optional ByVal separate_bytes As Boolean = True) As String
        ' Convert to hex.
        Dim hex_string As String = long_value.ToString("X")
        hex_string = hex_string.PadLeft(16, "0"c)
        Dim result As String = ""
        Dim i As Integer
        For i = 0 To 15
            ' Get the next digit.
            Dim hex_digit As Integer = Integer.Parse(hex_string.Substring(i, 1), Globalization.NumberStyles.HexNumber)

            ' Convert to binary.
            Dim bit_value As Integer = 8
            Dim one_digit_binary As String = ""
            For j As Integer = 0 To 3
                If (hex_digit And bit_value) <> 0 Then
                    one_digit_binary &= "1"
                Else
                    one_digit_binary &= "0"
                End If
                bit_value \= 2
            Next
            ' Add this bit to the result.
            result &= one_digit_binary
        Next
        If (separate_bytes) Then
            ' Add spaces between every 8 bits.
            Dim bin_string As String = ""
            For i = 0 To result.Length - 8 Step 8
                bin_string &= result.Substring(i, 8) & " "
            Next i
            result = bin_string.Substring(0, bin_string.Length - 1)
        End If

        Return result
    End Function
    ''' <summary>
    ''' Accepts an optional &amp;B prefix and embedded spaces, then left-pads to 64 digits. It
    ''' rebuilds 16 hex digits, four bits at a time, and parses them, so 01000001 yields 65.
    ''' </summary>
    Private Function BinaryToLong(ByVal binary_value As String) As Long
        ' Remove leading "&B" if present.
        binary_value = binary_value.Trim().ToUpperInvariant()
        If (binary_value.StartsWith("&B")) Then _
            binary_value = binary_value.Substring(2)

        ' Remove spaces.
        binary_value = binary_value.Replace(" ", "")

        ' Pad to full 64-digit width.
        binary_value = binary_value.PadLeft(64, "0"c)

        ' Get the string's hex value.
        Dim result As String = ""
        Dim i As Integer
        For i = 0 To 15
            ' Get the next hex digit.
            Dim bit_value As Integer = 1
            Dim hex_digit As Integer = 0
            For j As Integer = 3 To 0 Step -1
                If (binary_value.Substring((i * 4) + j, 1).Equals("1")) Then _
                    hex_digit += bit_value
                bit_value *= 2
            Next j

            ' Add this hex digit to the result.
            result &= hex_digit.ToString("X")
        Next i

        Return Long.Parse(result, System.Globalization.NumberStyles.HexNumber)
    End Function
    ''' <summary>
    ''' Reads the drawing's settings Xrecord text, writes it to DocSettings.xml in the local
    ''' settings folder and deserializes that file. It returns Nothing when the drawing has no
    ''' stored settings, when the XML does not deserialize, or when any step throws.
    ''' </summary>
    Private Shared Function GetDocSetting(ByVal Doc As Document) As Settings
        Try


            Dim lSettings As Settings = Nothing
            Dim SettingsStr As String = String.Empty
            Dim SettingsFile As String
            If MUtility.AppLocalSettingsPath = String.Empty Then
                Dim Util As New CUtility
                SettingsFile = Util.LocalSettingsPath & "\" & "DocSettings.xml"
                Util = Nothing
            Else
                SettingsFile = MUtility.AppLocalSettingsPath & "\" & "DocSettings.xml"
            End If
            SettingsStr = ReadSettings(Doc, "HyDrawSettings")

            If Not SettingsStr.Trim Is String.Empty Then

                Dim serializer As New XmlSerializer(GetType(Settings))

                ' The drawing's XML passes through this file so that the serializer can read it as
                ' a stream; the file is overwritten on every call.
                Dim Opr As New StreamWriter(SettingsFile)
                Opr.Write(SettingsStr)
                Opr.Close()
                Opr = Nothing

                Dim fStream As New StreamReader(SettingsFile)

                Try
                    'Pass the file path and the file stream to the Deserialize.
                    lSettings = CType(serializer.Deserialize(fStream), Settings)
                Catch ex As Exception
                End Try

                fStream.Close()
                serializer = Nothing
                fStream = Nothing

            End If
            Return lSettings
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Looks only in the extension dictionary of the drawing's named objects dictionary. An empty
    ''' string comes back when that dictionary does not exist or the entry is missing, because
    ''' ReadDictionary swallows the lookup error.
    ''' </summary>
    Private Shared Function ReadSettings(ByVal Doc As Document, ByVal XRecordName As String) As String
        Dim WriteMessage As String = String.Empty
        Using docTrans As OpenCloseTransaction = Doc.Database.TransactionManager.StartOpenCloseTransaction()
            Try
                Dim dict As DBDictionary = CType(docTrans.GetObject(Doc.Database.NamedObjectsDictionaryId, OpenMode.ForRead), DBDictionary)

                ' Entries are kept on the named objects dictionary's extension dictionary, the
                ' same place AddToExtDictionary writes them, not in the dictionary itself.
                Dim dictObjId As ObjectId = dict.ExtensionDictionary
                If Not dictObjId.IsNull Then
                    Dim Doc_Dict As DBDictionary = CType(docTrans.GetObject(dictObjId, OpenMode.ForRead), DBDictionary)
                    WriteMessage = ReadDictionary(Doc_Dict, XRecordName)
                End If
                docTrans.Commit()
            Catch
                docTrans.Abort()
            End Try
        End Using
        Return WriteMessage

    End Function

    Public Shared Function ReadDictionary(ByVal DictionaryIn As DBDictionary, ByVal XRecordName As String) As String
        Dim WriteMessage As String = String.Empty

        Using trans As OpenCloseTransaction = DictionaryIn.Database.TransactionManager.StartOpenCloseTransaction()
            Try
                ' GetAt throws for a missing entry; the catch aborts the transaction and leaves
                ' the empty result.
                Dim pXrec As Xrecord = trans.GetObject(DictionaryIn.GetAt(XRecordName), OpenMode.ForRead)
                Dim pResBuf As ResultBuffer = pXrec.Data
                WriteMessage = GetStrFromBuffer(pResBuf, XRecordName)
                trans.Commit()
            Catch
                trans.Abort()
            End Try
        End Using
        Return WriteMessage
    End Function

    ''' <summary>
    ''' Loads the line type into the active drawing only when the table lacks it. It tries the
    ''' add-in's own .lin file first and falls back to acad.lin if that load throws, using the
    ''' upper-cased name for both the lookup and the load. The lock and the transaction are released
    ''' in Finally even when loading fails.
    ''' </summary>
    Friend Shared Sub CheckNLoadLineType(ByVal LineType As String)

        Dim trans As Transaction
        trans = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
        Dim dwglock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
        dwglock = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim pLT As LinetypeTable = CType(trans.GetObject(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.LinetypeTableId, OpenMode.ForRead), LinetypeTable)
            If Not pLT.Has(LineType.ToUpperInvariant) Then
                Try
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.LoadLineTypeFile(LineType.ToUpperInvariant, "HyDraw.lin")
                Catch
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.LoadLineTypeFile(LineType.ToUpperInvariant, "acad.lin")
                End Try
            End If
            trans.Commit()
        Catch ex As Exception
            trans.Abort()
        Finally
            dwglock.Dispose()
            trans.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Embeds whatever Settings.xml currently holds on disk into the drawing. The layout is a type
    ''' 1 value with the file name, a { marker, the bytes in type 310 chunks, then }, and
    ''' GetStrFromBuffer depends on exactly this shape. PushDbmod and PopDbmod keep the write from
    ''' marking the drawing as modified.
    ''' </summary>
    Private Shared Sub SaveDocSetting(ByVal obj As Settings, ByVal Doc As Document)

        Dim SettingsFile As String = String.Empty
        If MUtility.AppLocalSettingsPath = String.Empty Then
            Dim Util As New CUtility
            SettingsFile = Util.SettingsFile
            Util = Nothing
        Else
            SettingsFile = MUtility.AppLocalSettingsPath & "\Settings.xml"
        End If

        Dim SettingsFileinfo As System.IO.FileInfo = New System.IO.FileInfo(SettingsFile)
        Dim SettingsFileBuffer As ResultBuffer = New ResultBuffer(New TypedValue(1, SettingsFileinfo.Name))
        SettingsFileBuffer.Add(New TypedValue(102, "{"))
        Dim br As BinaryReader = New BinaryReader(SettingsFileinfo.Open(FileMode.Open))
        ' Each type 310 value holds at most 127 bytes, the binary chunk limit, so the file is read
        ' in 127-byte pieces until ReadBytes returns an empty array.
        Dim btArray() As Byte = br.ReadBytes(127)
        Do While btArray.Length > 0
            SettingsFileBuffer.Add(New TypedValue(310, btArray))
            btArray = br.ReadBytes(127)
        Loop
        br.Close()
        SettingsFileBuffer.Add(New TypedValue(102, "}"))
        Doc.PushDbmod()
        Dim lock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
        lock = Doc.LockDocument()
        AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HyDrawSettings", SettingsFileBuffer)
        lock.Dispose()
        Doc.PopDbmod()
    End Sub
    ''' <summary>
    ''' Opens the object for write, makes sure it has an extension dictionary and stores the data
    ''' under EntryName. Any exception from CreateExtensionDictionary is ignored and the dictionary
    ''' is then opened through ExtensionDictionary. SetAt replaces an entry of the same name, so
    ''' each save overwrites the previous value, and any other error aborts the whole write.
    ''' </summary>
    Public Shared Sub AddToExtDictionary(ByVal EntityID As ObjectId, ByVal EntryName As String, ByVal EntryData As ResultBuffer)

        'Start a transaction
        Using CurrentTransaction As OpenCloseTransaction = EntityID.Database.TransactionManager.StartOpenCloseTransaction()
            Try
                ' Get the DBObject
                Dim theDBObject As DBObject = CurrentTransaction.GetObject(EntityID, OpenMode.ForWrite)

                'Create the xRecord
                Dim theDataXrecord As New Xrecord

                'add the data to the Xrecord with the ResultBuffer
                theDataXrecord.Data = EntryData
                Try
                    theDBObject.CreateExtensionDictionary()
                Catch
                End Try

                'open the dictionary
                Dim Doc_Dict As DBDictionary = CurrentTransaction.GetObject(theDBObject.ExtensionDictionary, OpenMode.ForWrite)

                Doc_Dict.SetAt(EntryName, theDataXrecord)
                CurrentTransaction.AddNewlyCreatedDBObject(theDataXrecord, True)
                CurrentTransaction.Commit()
            Catch
                CurrentTransaction.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Decodes an Xrecord according to its name. Counter entries, meaning names starting with
    ''' ItemID plus ISOPrefix and HoseID, return the first text value, and ISOItemIDString returns
    ''' the last one. The settings and component-code entries join every type 310 chunk between the
    ''' { and } markers into one byte array and decode it as UTF-8; those two also drop three
    ''' leading ??? characters when the text does not already start with &lt;?.
    ''' </summary>
    Private Shared Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer, ByVal XRecordName As String) As String

        Dim FileStruc As Boolean
        Dim ByteArr() As Byte
        Dim source() As Byte

        Dim sourceOffset As Integer
        Dim FileCount As Integer = 1
        Dim CurrValueStr As String = String.Empty
        For Each item As TypedValue In myResBuffer
            If XRecordName.StartsWith("ItemID", StringComparison.Ordinal) Then
                If item.TypeCode = 1 Then
                    CurrValueStr = item.Value.ToString()
                    Exit For
                End If
            ElseIf XRecordName = "ISOPrefix" Then
                If item.TypeCode = 1 Then
                    CurrValueStr = item.Value.ToString()
                    Exit For
                End If
            ElseIf XRecordName = "HoseID" Then
                If item.TypeCode = 1 Then
                    CurrValueStr = item.Value.ToString()
                    Exit For
                End If
            ElseIf XRecordName = "HyDrawSettings" Then
                ' Chunks are collected only after the { marker and reading stops at }, so the
                ' leading type 1 file-name value is skipped.
                If item.TypeCode = 102 Then
                    Select Case item.Value
                        Case "{" : FileStruc = True
                        Case "}" : Exit For
                    End Select
                End If
                If FileStruc = True And item.TypeCode = 310 Then
                    ByteArr = DirectCast(item.Value, Byte())
                    'Copy the data byte array into the source array
                    'Calculate the total size needed
                    Dim super As Integer
                    ' FileCount marks the first chunk, which starts at offset 0; each later chunk
                    ' starts at the current array length. Chunks of 127 and 50 bytes give a
                    ' 177-byte array with the second chunk at offset 127.
                    If FileCount = 1 Then
                        super = 0
                        FileCount = 2
                    Else
                        super = source.Length()
                        FileCount = FileCount + 1
                    End If
                    sourceOffset = super + ByteArr.Length - 1
                    ReDim Preserve source(sourceOffset)
                    ByteArr.CopyTo(source, super)

                End If

            ElseIf XRecordName = "ComponentCodeItemID" Then
                If item.TypeCode = 102 Then
                    Select Case item.Value
                        Case "{" : FileStruc = True
                        Case "}" : Exit For
                    End Select
                End If
                If FileStruc = True And item.TypeCode = 310 Then
                    ByteArr = DirectCast(item.Value, Byte())
                    'Copy the data byte array into the source array
                    'Calculate the total size needed
                    Dim super As Integer
                    If FileCount = 1 Then
                        super = 0
                        FileCount = 2
                    Else
                        super = source.Length()
                        FileCount = FileCount + 1
                    End If
                    sourceOffset = super + ByteArr.Length - 1
                    ReDim Preserve source(sourceOffset)
                    ByteArr.CopyTo(source, super)

                End If

            ElseIf XRecordName = "ISOItemIDString" Then
                If item.TypeCode = 1 Then
                    CurrValueStr = item.Value.ToString()
                End If
            End If
        Next
        ' source stays Nothing when no chunk was read, so text values found for counter entries
        ' are returned as read.
        If Not IsNothing(source) Then
            CurrValueStr = ByteArrayToStr(source)
        End If
        Try
            If XRecordName = "HyDrawSettings" Then
                If Not CurrValueStr.StartsWith("<?") Then
                    If CurrValueStr.StartsWith("???") Then
                        CurrValueStr = CurrValueStr.Remove(0, 3)
                    End If
                End If
            End If
            If XRecordName = "ComponentCodeItemID" Then
                If Not CurrValueStr.StartsWith("<?") Then
                    If CurrValueStr.StartsWith("???") Then
                        CurrValueStr = CurrValueStr.Remove(0, 3)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return CurrValueStr

    End Function

    Public Shared Sub Log(ByVal str As String)

    End Sub

    ''' <summary>
    ''' Decodes with UTF-8, the same encoding GetBufferFromString and SaveComponentCodeItemID use
    ''' when splitting text into chunks.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        Dim enc As UTF8Encoding = New UTF8Encoding
        Return enc.GetString(dBytes)
    End Function

    ''' <summary>
    ''' Stores the value as text under ItemID, replacing the previous value; GetNewItemID(Doc) reads
    ''' it back and advances it. The document is locked only around the dictionary write.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsed(ByVal LastItemIDUsed As String, ByVal Doc As Document)
        Dim ltrans As Transaction = Doc.Database.TransactionManager.StartTransaction()
        Try
            Dim ItemIDBuffer As New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            Dim lock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
            lock = Doc.LockDocument()
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ItemID", ItemIDBuffer)
            lock.Dispose()
            ltrans.Commit()
        Catch ex As Exception
            ltrans.Abort()
        Finally
            ltrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Stores the counter, then writes the value into the first attribute tagged ITEM# on the block
    ''' reference. A polyline is accepted without any attribute change. For any other non-block
    ''' entity the attribute error is ignored, while the stored counter has already been updated.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsed(ByVal oEntityId As ObjectId, ByVal LastItemIDUsed As String, ByVal Doc As Document)
        Dim ltrans As Transaction = oEntityId.Database.TransactionManager.StartTransaction()
        Dim dwglock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
        dwglock = Doc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim ItemIDBuffer As New ResultBuffer(New TypedValue(1, LastItemIDUsed))

            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ItemID", ItemIDBuffer)
            Try

                Dim ent As Entity = ltrans.GetObject(oEntityId, OpenMode.ForRead)
                If TypeOf ent Is Polyline Then
                    ltrans.Commit()
                    Exit Sub
                End If
                Dim blockRef As BlockReference = ltrans.GetObject(oEntityId, OpenMode.ForRead)
                Dim attRefColl As AttributeCollection = blockRef.AttributeCollection
                ' Search for the 'AttributeReference' with the required value for the 'Tag' property
                For Each attId As ObjectId In attRefColl
                    Dim attRef As AttributeReference
                    attRef = CType(ltrans.GetObject(attId, OpenMode.ForWrite), AttributeReference)
                    ' Only the first attribute with the ITEM# tag is changed; the loop stops
                    ' there.
                    If attRef.Tag = "ITEM#" Then
                        attRef.TextString = LastItemIDUsed
                        attRef.Dispose()
                        Exit For
                    End If
                Next
            Catch

            End Try
            ltrans.Commit()
        Catch ex As Exception
            ltrans.Abort()
        Finally
            dwglock.Dispose()
            ltrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text of the ISOItemIDString entry, or an empty string when the drawing has none.
    ''' </summary>
    Public Shared Function GetItemIDStringForISOStyle(ByVal Doc As Document, ByVal XRecordName As String) As String
        Return ReadSettings(Doc, "ISOItemIDString")
    End Function
    ''' <summary>
    ''' Stores the text under ISOItemIDString and swallows errors; unlike the counter savers, it
    ''' does not lock the document itself.
    ''' </summary>
    Public Shared Sub SaveItemIDStringForISOStyle(ByVal ISOStr As String, ByVal Doc As Document)
        Try
            Dim ItemIDBuffer As New ResultBuffer(New TypedValue(1, ISOStr))
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ISOItemIDString", ItemIDBuffer)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Starts with an application-name value, then adds the UTF-8 bytes in chunks of at most 127
    ''' bytes. The loop runs CInt((length - 1) / 127) + 1 times; for 300 bytes that is 3 passes
    ''' copying 127, 127 and 46 bytes. An empty string produces only the name entry.
    ''' </summary>
    Public Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
        Dim ItemIDBuffer As New ResultBuffer
        ItemIDBuffer.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, AppName))
        Dim enc As UTF8Encoding = New UTF8Encoding
        Dim destin(126) As Byte
        Dim sourceOffset As Integer = 0
        Dim source() As Byte = enc.GetBytes(Str)

        Dim loopvar As Integer
        For loopvar = 0 To CInt((source.Length - 1) / 127)
            If sourceOffset < (source.Length - 127) Then
                System.Array.Copy(source, sourceOffset, destin, 0, 127)
                ItemIDBuffer.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, destin))
                sourceOffset = sourceOffset + 127
            Else
                If sourceOffset < source.Length Then
                    Dim copyLen As Integer
                    copyLen = source.Length - sourceOffset
                    ReDim destin(copyLen - 1)
                    System.Array.Copy(source, sourceOffset, destin, 0, copyLen)
                    ItemIDBuffer.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, destin))
                    sourceOffset = sourceOffset + 127
                End If
            End If
        Next
        Return ItemIDBuffer
    End Function

    Public Shared Function GetProductDetails() As String()
        Dim rMan As New ResManager
        Dim RegKey As String = CurrentRegistryKeyEN

        Try
            ' Only en-US selects the EN key; every other culture, Italian or not, gets the IT key.
            If rMan.GetCurrentCulture().ToString = "en-US" Then
                RegKey = CurrentRegistryKeyEN
            Else
                RegKey = CurrentRegistryKeyIT
            End If
        Catch ex As Exception

        End Try
        rMan = Nothing

        Dim ProductDetails() As String = RegKey.Split("-"c)
        Dim Indx As Integer = RegKey.IndexOf("R") + 1
        Dim ReleaseDate As String = RegKey.Substring(Indx, 4)

        Dim ProductInfo() As String = {"HyDraw CAD 2024", "2024.0.0.1 R", ReleaseDate, ProductDetails(1), "2023 Fluxon, Inc."}
        Try
            Dim ConfigFilePath As String = String.Empty
            Dim CodeBase As String = System.Reflection.Assembly.GetExecutingAssembly.CodeBase
            CodeBase = CodeBase.Remove(0, 8)
            Dim folderPath As String = Path.GetDirectoryName(CodeBase)
            CodeBase = folderPath & "\" & "HyDrawCAD Config"
            ConfigFilePath = CodeBase & ".xml"
            Dim xmlDoc As New XmlDocument()

            If Not File.Exists(ConfigFilePath) Then
                Return ProductInfo
            End If
            xmlDoc.Load(ConfigFilePath)
            ProductInfo(0) = xmlDoc.SelectSingleNode("//add[@key='" & "ProductVersion" & "']/@value").Value
            ProductInfo(1) = xmlDoc.SelectSingleNode("//add[@key='" & "HyDrawBuildVersion" & "']/@value").Value
            ProductInfo(2) = xmlDoc.SelectSingleNode("//add[@key='" & "ReleaseYear" & "']/@value").Value
            ProductInfo(3) = xmlDoc.SelectSingleNode("//add[@key='" & "HyDrawRegistryCode" & "']/@value").Value
        Catch ex As Exception
            Return ProductInfo
        End Try
        Return ProductInfo
    End Function
    ''' <summary>
    ''' Starts from the built-in help address and replaces it with the UserManual entry of the XML
    ''' config file beside the assembly. Any error, including a missing file or key, yields the
    ''' built-in address.
    ''' </summary>
    Public Shared Function GetUserManualFromConfigurationFile() As String
        Dim UserManualAddress As String = "https://www.fluxon.example/Help/HyDraw-CAD-2024/index.htm#t=Home.htm" 'Default WebAddress;
        Try
            Dim ConfigFilePath As String = String.Empty
            Dim CodeBase As String = System.Reflection.Assembly.GetExecutingAssembly.CodeBase
            CodeBase = CodeBase.Remove(0, 8)
            Dim folderPath As String = Path.GetDirectoryName(CodeBase)
            CodeBase = folderPath & "\" & "HyDrawCAD Config"
            ConfigFilePath = CodeBase & ".xml"
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(ConfigFilePath)
            If Not File.Exists(ConfigFilePath) Then
                Return UserManualAddress
            Else
                UserManualAddress = xmlDoc.SelectSingleNode("//add[@key='" & "UserManual" & "']/@value").Value
            End If
        Catch ex As Exception
            UserManualAddress = "https://www.fluxon.example/Help/HyDraw-CAD-2024/index.htm#t=Home.htm" 'Default WebAddress;
        End Try
        Return UserManualAddress
    End Function
    ''' <summary>
    ''' Keeps a separate counter per medium under ItemID followed by mediumCode, so each medium
    ''' numbers independently, and also writes the value into the block's ITEM# attribute. Unlike
    ''' SaveLastItemIDUsed there is no polyline check, so a non-block entity throws and aborts the
    ''' transaction.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsedWithMediumCode(ByVal oEntityId As ObjectId, ByVal LastItemIDUsed As String, ByVal Doc As Document, ByVal mediumCode As String)
        Dim ltrans As Transaction = oEntityId.Database.TransactionManager.StartTransaction()
        Dim dwglock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
        dwglock = Doc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim ItemIDBuffer As New ResultBuffer(New TypedValue(1, LastItemIDUsed))

            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ItemID" + mediumCode, ItemIDBuffer)

            Dim blockRef As BlockReference = ltrans.GetObject(oEntityId, OpenMode.ForRead)
            Dim attRefColl As AttributeCollection = blockRef.AttributeCollection
            ' Search for the 'AttributeReference' with the required value for the 'Tag' property
            For Each attId As ObjectId In attRefColl
                Dim attRef As AttributeReference
                attRef = CType(ltrans.GetObject(attId, OpenMode.ForWrite), AttributeReference)
                If attRef.Tag = "ITEM#" Then
                    attRef.TextString = LastItemIDUsed
                    attRef.Dispose()
                    Exit For
                End If
            Next

            ltrans.Commit()
        Catch ex As Exception
            ltrans.Abort()
        Finally
            dwglock.Dispose()
            ltrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Stores only the per-medium counter, ItemID followed by mediumCode, with the document locked
    ''' around the dictionary write.
    ''' </summary>
    Public Shared Sub SaveLastItemIDUsedWithMediumCode(ByVal LastItemIDUsed As String, ByVal Doc As Document, ByVal mediumCode As String)
        Dim ltrans As Transaction = Doc.Database.TransactionManager.StartTransaction()
        Try
            Dim ItemIDBuffer As New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            Dim lock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
            lock = Doc.LockDocument()
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ItemID" + mediumCode, ItemIDBuffer)
            lock.Dispose()
            ltrans.Commit()
        Catch ex As Exception
            ltrans.Abort()
        Finally
            ltrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Keeps one XML element per component type and code under a ComponentTypes root. Type Check
    ''' Valve with code CV-10 and ID 4 becomes &lt;CheckValve ComponentCode="CV-10"
    ''' LastUsedID="4"&gt;&lt;/CheckValve&gt;. A matching element has its LastUsedID replaced;
    ''' otherwise the new element is appended. GetLastComponentCodeID applies the same space removal
    ''' and name encoding, so lookups match.
    ''' </summary>
    Public Shared Sub SaveLastComponentCodeItemIDUsed(ByVal Doc As Document, ByVal componentType As String, ByVal ComponentCode As String, ByVal itemID As String)
        Dim ItemExist As Boolean = False
        Dim ComponentItemIDXML As String = String.Empty
        Dim ComponentItemIDAsBuffer As String = String.Empty
        ' Spaces are removed and any characters not allowed in an XML element name are encoded, so
        ' the type can serve as the element name.
        componentType = XmlConvert.EncodeLocalName(componentType.Replace(" ", ""))
        ComponentItemIDXML = "<" & componentType
        ComponentItemIDXML = ComponentItemIDXML & " " & "ComponentCode = " & """" & SecurityElement.Escape(ComponentCode) & """"
        ComponentItemIDXML = ComponentItemIDXML & " " & "LastUsedID = " & """" & itemID & """"
        ComponentItemIDXML = ComponentItemIDXML & "></"
        ComponentItemIDXML = ComponentItemIDXML & componentType & ">"
        Dim ComponentCodeIDs As String = ReadSettings(Doc, "ComponentCodeItemID")
        Dim xmlDoc As New XmlDocument()

        Try
            ' Nothing stored yet, so the root is created holding just this one element.
            If ComponentCodeIDs = String.Empty Then
                ComponentItemIDAsBuffer = "<ComponentTypes>" & ComponentItemIDXML & "</ComponentTypes>"
                xmlDoc.LoadXml(ComponentItemIDAsBuffer)
            Else
                xmlDoc.LoadXml(ComponentCodeIDs)


                If xmlDoc.ChildNodes.Count > 0 Then
                    Dim count As Integer = xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    Dim i As Integer = 0
                    For i = 0 To count
                        If xmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Name = componentType Then
                            If xmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes.GetNamedItem("ComponentCode").InnerText = ComponentCode Then
                                xmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes.GetNamedItem("LastUsedID").InnerText = itemID
                                ItemExist = True
                                Exit For
                            End If
                        End If
                    Next
                End If

                If ItemExist = False Then
                    Dim XmlDdocumentFragment As XmlDocumentFragment
                    XmlDdocumentFragment = xmlDoc.CreateDocumentFragment
                    XmlDdocumentFragment.InnerXml = ComponentItemIDXML
                    xmlDoc.ChildNodes.Item(0).AppendChild(XmlDdocumentFragment)
                End If

            End If
            ' The whole document is written back each time, replacing the previous entry in the
            ' drawing.
            SaveComponentCodeItemID(Doc, xmlDoc.InnerXml)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Uses the same stored shape as SaveDocSetting, a name value, then {, then 127-byte type 310
    ''' chunks, then }, which GetStrFromBuffer reassembles for the ComponentCodeItemID entry. Chunk
    ''' sizes follow the same loop as GetBufferFromString, and the drawing is locked only around the
    ''' dictionary write.
    ''' </summary>
    Public Shared Sub SaveComponentCodeItemID(ByVal Doc As Document, ByVal ComponentItemIDXML As String)
        Dim Buffer As New ResultBuffer
        Buffer.Add(New TypedValue(1, "ComponentCodeItemID"))
        Dim enc As UTF8Encoding = New UTF8Encoding
        Dim destin(126) As Byte
        Dim sourceOffset As Integer = 0
        Dim source() As Byte = enc.GetBytes(ComponentItemIDXML)

        Try
            Doc.PushDbmod()
            Buffer.Add(New TypedValue(102, "{"))
            Dim loopvar As Integer
            For loopvar = 0 To CInt((source.Length - 1) / 127)
                If sourceOffset < (source.Length - 127) Then
                    System.Array.Copy(source, sourceOffset, destin, 0, 127)
                    Buffer.Add(New TypedValue(310, destin))
                    sourceOffset = sourceOffset + 127
                Else
                    If sourceOffset < source.Length Then
                        Dim copyLen As Integer
                        copyLen = source.Length - sourceOffset
                        ReDim destin(copyLen - 1)
                        System.Array.Copy(source, sourceOffset, destin, 0, copyLen)
                        Buffer.Add(New TypedValue(310, destin))
                        sourceOffset = sourceOffset + 127
                    End If
                End If
            Next
            Buffer.Add(New TypedValue(102, "}"))
            Dim lock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
            lock = Doc.LockDocument()
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ComponentCodeItemID", Buffer)
            lock.Dispose()
            Doc.PopDbmod()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns the LastUsedID for the matching type and code. It returns an empty string when the
    ''' XML cannot be parsed or no element matches, and it searches only the children of the first
    ''' top-level node.
    ''' </summary>
    Public Shared Function GetLastComponentCodeID(ByVal ComponentsItemIDXdata As String, ByVal componentType As String, ByVal ComponentCode As String)
        Dim ComponentItemIDAsBuffer As String = String.Empty
        Dim xmlDoc As New XmlDocument()
        componentType = XmlConvert.EncodeLocalName(componentType.Replace(" ", ""))
        Try
            xmlDoc.LoadXml(ComponentsItemIDXdata)
        Catch ex As Exception
            Return String.Empty
        End Try
        If xmlDoc.ChildNodes.Count > 0 Then
            Dim count As Integer = xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
            Dim i As Integer = 0
            For i = 0 To count
                If xmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Name = componentType Then
                    If xmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes.GetNamedItem("ComponentCode").InnerText = ComponentCode Then
                        Return xmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes.GetNamedItem("LastUsedID").InnerText
                    End If
                End If
            Next
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Returns 1 when nothing is stored for this type and code; otherwise it returns the ID that
    ''' follows the stored one, as computed by GetNewItemID.
    ''' </summary>
    Public Shared Function GetNewItemIDComponentCode(ByVal Doc As Document, ByVal componentType As String, ByVal ComponentCode As String) As String

        Dim CurrValueStr As String = String.Empty
        Dim LastUsedItemID As String = String.Empty
        CurrValueStr = ReadSettings(Doc, "ComponentCodeItemID")
        If CurrValueStr.Trim = String.Empty Then Return 1
        LastUsedItemID = GetLastComponentCodeID(CurrValueStr, componentType, ComponentCode)
        If LastUsedItemID.Trim = String.Empty Then Return 1
        Return GetNewItemID(LastUsedItemID)
    End Function

    ''' <summary>
    ''' Each medium code has its own counter entry, ItemID followed by the code; a missing or empty
    ''' entry starts at 1.
    ''' </summary>
    Public Shared Function GetNewItemIDMediumCode(ByVal Doc As Document, ByVal MediumCode As String) As String

        Dim CurrValueStr As String = String.Empty
        CurrValueStr = ReadSettings(Doc, "ItemID" + MediumCode)
        If CurrValueStr.Trim = String.Empty Then Return 1
        Return GetNewItemID(CurrValueStr)
    End Function

    ''' <summary>
    ''' Reads the plain ItemID counter that SaveLastItemIDUsed writes; a missing or empty entry
    ''' starts at 1.
    ''' </summary>
    Public Shared Function GetNewItemID(ByVal Doc As Document) As String

        Dim CurrValueStr As String = String.Empty
        CurrValueStr = ReadSettings(Doc, "ItemID")
        If CurrValueStr.Trim = String.Empty Then Return 1
        Return GetNewItemID(CurrValueStr)
    End Function
    ''' <summary>
    ''' Computes the ID that follows CurrentID. Whole integers just increase, so 12 gives 13.
    ''' Otherwise SplitText splits off the longest numeric tail, so A09 gives A10, and A-3 gives A-4
    ''' because negative tails count away from zero. A letter tail steps through the alphabet: B
    ''' gives C, Z gives AA and AZ gives BA, and lower case does the same, with z giving aa.
    ''' </summary>
    Public Shared Function GetNewItemID(ByVal CurrentID As String) As String

        Dim CurrValueStr As String = CurrentID
        Dim ItemID As Integer = 0
        If CurrValueStr.Trim = String.Empty Then Return 1
        If Integer.TryParse(CurrValueStr, ItemID) Then
            ItemID = ItemID + 1
            Return ItemID.ToString()
        Else
            Dim SecondPart As String = String.Empty
            Dim FirstPart As String = String.Empty
            If CurrValueStr.Length > 1 Then
                SplitText(CurrValueStr, FirstPart, SecondPart)
            Else
                SecondPart = CurrValueStr
                FirstPart = String.Empty
            End If
            Dim SecPartID As Integer
            If Integer.TryParse(SecondPart, SecPartID) Then
                If SecPartID < 0 Then
                    SecPartID = SecPartID - 1
                    Return FirstPart & SecPartID.ToString()
                Else
                    SecPartID = SecPartID + 1
                    ' Zero padding is kept only when the old tail began with 0: 09 gives 10, 099
                    ' gives 100, and 9 gives 10 unpadded.
                    Return FirstPart & SecPartID.ToString().PadLeft(If(SecondPart.StartsWith("0"), SecondPart.Length, 0), "0"c)
                End If
            Else
                ' Convert.ToChar needs SecondPart to be exactly one character, which is what
                ' SplitText yields when the last character is not numeric.
                SecPartID = Convert.ToInt32(Convert.ToChar(SecondPart))

                If Not Char.ToUpper(CChar(SecondPart), New CultureInfo("en-US")) = "Z" Then
                    SecPartID = SecPartID + 1
                    Return FirstPart & Convert.ToChar(SecPartID)
                Else
                    ' Z wraps by subtracting 25, turning Z (90) into A (65) and z (122) into a
                    ' (97), and the carry goes to FirstPart, or a new A or a when FirstPart is
                    ' empty.
                    SecPartID = SecPartID - 25
                    If FirstPart = String.Empty Then
                        If SecPartID = 65 Then
                            FirstPart = "A"
                        ElseIf SecPartID = 97 Then
                            FirstPart = "a"
                        End If
                    Else
                        FirstPart = ChangeFirstPart(FirstPart)
                    End If
                    Return FirstPart & Convert.ToChar(SecPartID)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Increments the last letter of FPart with carry: A gives B, AZ gives BA, Z gives AA and ZZ
    ''' gives AAA, and lower case follows the same pattern with aa. When the last character is not a
    ''' letter it is dropped and the rest is returned, so B1 gives B.
    ''' </summary>
    Private Shared Function ChangeFirstPart(ByVal FPart As String) As String
        If Not FPart.Trim() = String.Empty Then
            Dim LastChar As String = FPart.Substring(FPart.Length - 1)
            FPart = FPart.Remove(FPart.Length - 1)
            Dim lastByte As Integer = Convert.ToInt32(Convert.ToChar(LastChar))

            If lastByte > 64 And lastByte < 90 Then
                Return FPart & Convert.ToChar(lastByte + 1)
            ElseIf lastByte = 90 Then

                If FPart = String.Empty Then
                    Return "AA"
                Else
                    Return ChangeFirstPart(FPart) & "A"
                End If

            End If

            If lastByte > 96 And lastByte < 122 Then
                Return FPart & Convert.ToChar(lastByte + 1)
            ElseIf lastByte = 122 Then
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
    ''' Grows the tail one character at a time from the right while it still parses as an integer,
    ''' then steps back one, so AB12 gives AB and 12. When even the last character is not numeric,
    ''' that character alone is the tail, so AB gives A and B. When every tail parses, the loop ends
    ''' with an empty first part and the whole text as the tail.
    ''' </summary>
    Public Shared Sub SplitText(ByVal TextToSplit As String, ByRef FisrtPart As String, ByRef Secondpart As String)
        Dim iCharCount As Integer = TextToSplit.Length
        Dim cntNumberID As Integer
        Dim i As Integer
        For i = 1 To iCharCount
            Secondpart = TextToSplit.Substring(iCharCount - i)
            FisrtPart = TextToSplit.Substring(0, iCharCount - i)
            Dim SecondpartAsID As Integer
            If Not Integer.TryParse(Secondpart, SecondpartAsID) Then
                If i > 1 Then
                    Secondpart = TextToSplit.Substring(iCharCount - (i - 1))
                    FisrtPart = TextToSplit.Substring(0, iCharCount - (i - 1))

                End If
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Stores the ISO prefix text under ISOPrefix, replacing the previous value; GetISOPrefix reads
    ''' it back unchanged.
    ''' </summary>
    Public Shared Sub SaveISOPrefix(ByVal LastItemIDUsed As String, ByVal Doc As Document)
        Dim ltrans As Transaction = Doc.Database.TransactionManager.StartTransaction()
        Try
            Dim ItemIDBuffer As New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            Dim lock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
            lock = Doc.LockDocument()
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "ISOPrefix", ItemIDBuffer)
            lock.Dispose()
            ltrans.Commit()
        Catch ex As Exception
            ltrans.Abort()
        Finally
            ltrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Hose numbers use their own HoseID entry, so they count separately from item IDs;
    ''' GetNewHoseID reads and advances it.
    ''' </summary>
    Public Shared Sub SaveLastHoseIDUsed(ByVal LastItemIDUsed As String, ByVal Doc As Document)
        Dim ltrans As Transaction = Doc.Database.TransactionManager.StartTransaction()
        Try
            Dim ItemIDBuffer As New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            Dim lock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
            lock = Doc.LockDocument()
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HoseID", ItemIDBuffer)
            lock.Dispose()
            ltrans.Commit()
        Catch ex As Exception
            ltrans.Abort()
        Finally
            ltrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Stores the hose counter, then writes it into the block's ITEM# attribute; a non-block entity
    ''' throws, and the transaction is aborted.
    ''' </summary>
    Public Shared Sub SaveLastHoseIDUsed(ByVal oEntityId As ObjectId, ByVal LastItemIDUsed As String, ByVal Doc As Document)
        Dim ltrans As Transaction = oEntityId.Database.TransactionManager.StartTransaction()
        Dim dwglock As Autodesk.AutoCAD.ApplicationServices.DocumentLock
        dwglock = Doc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim ItemIDBuffer As New ResultBuffer(New TypedValue(1, LastItemIDUsed))
            AddToExtDictionary(Doc.Database.NamedObjectsDictionaryId, "HoseID", ItemIDBuffer)
            Dim blockRef As BlockReference = ltrans.GetObject(oEntityId, OpenMode.ForRead)
            Dim attRefColl As AttributeCollection = blockRef.AttributeCollection
            ' Search for the 'AttributeReference' with the required value for the 'Tag' property
            For Each attId As ObjectId In attRefColl
                Dim attRef As AttributeReference
                attRef = CType(ltrans.GetObject(attId, OpenMode.ForWrite), AttributeReference)
                If attRef.Tag = "ITEM#" Then
                    attRef.TextString = LastItemIDUsed
                    attRef.Dispose()
                    Exit For
                End If
            Next

            ltrans.Commit()
        Catch ex As Exception
            ltrans.Abort()
        Finally
            dwglock.Dispose()
            ltrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' A missing or empty HoseID starts at 1; otherwise the stored ID is advanced by GetNewItemID,
    ''' so H9 gives H10.
    ''' </summary>
    Public Shared Function GetNewHoseID(ByVal Doc As Document) As String

        Dim CurrValueStr As String = String.Empty
        CurrValueStr = ReadSettings(Doc, "HoseID")
        If CurrValueStr.Trim = String.Empty Then Return 1
        Return GetNewItemID(CurrValueStr)
    End Function
    Public Shared Function GetISOPrefix(ByVal Doc As Document) As String

        Return ReadSettings(Doc, "ISOPrefix")
    End Function
    ''' <summary>
    ''' Matches the localized display names from ResManager, so the text must be in the current UI
    ''' language; unrecognized text maps to kNone.
    ''' </summary>
    Public Shared Function GetBalloonTypeIndex(ByVal BalloonTypeString As String) As Settings.EnumBalloonType
        Dim rMan As New ResManager
        Select Case BalloonTypeString
            Case rMan.GetString("None") : Return Settings.EnumBalloonType.kNone
            Case rMan.GetString("Circle") : Return Settings.EnumBalloonType.kCircle
            Case rMan.GetString("Oval") : Return Settings.EnumBalloonType.kOval
            Case rMan.GetString("Rectangle") : Return Settings.EnumBalloonType.kRectangle
            Case rMan.GetString("RoundedRectangle") : Return Settings.EnumBalloonType.kRoundedRectangle
            Case rMan.GetString("Hexagon") : Return Settings.EnumBalloonType.kHexagon
            Case Else : Return Settings.EnumBalloonType.kNone
        End Select

    End Function
    ''' <summary>
    ''' Uses UserSpecifiedPath only when it is non-empty and the file exists, otherwise ConfigFile.
    ''' If the XML cannot be deserialized, the chosen file is overwritten with the embedded default
    ''' config and ConfigFile is read again. A missing file throws before deserialization and the
    ''' outer catch swallows it, leaving a fresh PathConfig with its built-in defaults.
    ''' </summary>
    Private Sub ReadConfig(Optional ByVal UserSpecifiedPath As String = "")
        Try
            PathConfiguration = New PathConfig
            Dim serializer As New XmlSerializer(GetType(PathConfig))


            Dim fStream As StreamReader
            If UserSpecifiedPath <> String.Empty And Me.IsFileExist(UserSpecifiedPath) = True Then
                fStream = New StreamReader(UserSpecifiedPath)
            Else
                Dim FilePath As String = ConfigFile.Trim()
                fStream = New StreamReader(FilePath)
            End If

            Try
                PathConfiguration = CType(serializer.Deserialize(fStream), PathConfig)

                fStream.Close()
            Catch ex As Exception
                fStream.Close()
                Dim FilePath As String
                If UserSpecifiedPath <> String.Empty And Me.IsFileExist(UserSpecifiedPath) = True Then
                    FilePath = UserSpecifiedPath
                Else
                    FilePath = ConfigFile.Trim()
                End If
                File.WriteAllText(FilePath, My.Resources.Config)
                serializer = New XmlSerializer(GetType(PathConfig))
                fStream = New StreamReader(ConfigFile.Trim())
                PathConfiguration = CType(serializer.Deserialize(fStream), PathConfig)
                fStream.Close()
            End Try

            serializer = Nothing
            fStream = Nothing

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Loads PathConfiguration only from the embedded Config resource and never touches Config.xml
    ''' on disk. If the resource cannot be deserialized, the built-in PathConfig defaults are used.
    ''' </summary>
    Public Sub ReadDefaultConfig()
        Try
            PathConfiguration = New PathConfig
            Dim serializer As New XmlSerializer(GetType(PathConfig))
            Dim fStream As IO.Stream
            fStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("HyDrawCAD2024_Utility.Config.xml")
            Try
                PathConfiguration = CType(serializer.Deserialize(fStream), PathConfig)
                fStream.Close()

            Catch ex As Exception
                PathConfiguration = New PathConfig
            End Try


            serializer = Nothing
            fStream = Nothing

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Unit suffixes carry a leading space so they can follow a number directly, e.g. 5 followed by
    ''' the imperial flow suffix reads 5 gpm. Every unit type other than kImperial gets the metric
    ''' suffix, here and in the three helpers below.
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
    ''' Serializes the whole PathConfiguration and replaces the target file. With UserSpecifiedPath
    ''' the file is written only when its parent folder exists; otherwise ConfigFile is used. Errors
    ''' appear in a message box instead of being raised, so the setters that call this do not pass
    ''' I/O failures on to their callers.
    ''' </summary>
    Public Sub SaveConfigFile(Optional ByVal UserSpecifiedPath As String = "")
        Dim rMan As New ResManager
        Try

            Dim fStream As StreamWriter
            If UserSpecifiedPath <> String.Empty Then
                If Me.IsFolderExist(Directory.GetParent(UserSpecifiedPath).FullName) Then
                    fStream = New StreamWriter(UserSpecifiedPath)
                End If
            Else
                Dim FilePath As String = ConfigFile
                fStream = New StreamWriter(FilePath)
            End If


            Dim serializer As New XmlSerializer(GetType(PathConfig))
            serializer.Serialize(fStream, PathConfiguration)
            fStream.Close()
            serializer = Nothing
            fStream = Nothing
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "HyDraw CAD")
        End Try
        rMan = Nothing

    End Sub

    ''' <summary>
    ''' Rescales the form's images, then, with a single monitor only, centres the form on the
    ''' primary screen if it sticks out horizontally. On a 1920-pixel-wide screen, an 800-pixel form
    ''' at X 1500 ends at 2300, so it moves to X 560. Vertical overflow is not checked, and with
    ''' several monitors the position is left as it is.
    ''' </summary>
    Public Shared Sub GetFormLocationAsPerScreen(ByVal OForm As Form)
        Dim p As System.Drawing.Point
        Try
            SetImageScaling(OForm)
        Catch ex As Exception

        End Try
        p = OForm.Location
        If Screen.AllScreens.Length = 1 Then
            If p.X > Screen.PrimaryScreen.Bounds.Width Or p.X < 0 Or (p.X + OForm.Width) > Screen.PrimaryScreen.Bounds.Width Then

                Dim cx As Integer = Screen.PrimaryScreen.Bounds.Width / 2 - OForm.Width / 2
                Dim cy As Integer = Screen.PrimaryScreen.Bounds.Height / 2 - OForm.Height / 2
                OForm.StartPosition = FormStartPosition.Manual
                OForm.Left = cx
                OForm.Top = cy
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike most properties above, this and the other plain SQL setters below only change the
    ''' in-memory configuration; SaveConfigFile must be called for the change to reach Config.xml.
    ''' </summary>
    Public Property UseMDToolsSQLLibrary() As Boolean
        Get
            Return PathConfiguration.UseMDToolsSQLLibrary
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.UseMDToolsSQLLibrary = value
        End Set
    End Property

    Public Property UseSQLLibrary() As Boolean
        Get
            Return PathConfiguration.UseSQLLibrary
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.UseSQLLibrary = value
        End Set
    End Property

    Public Property SQLServerName() As String
        Get
            Return PathConfiguration.SQLServerName
        End Get
        Set(ByVal value As String)
            PathConfiguration.SQLServerName = value
        End Set
    End Property

    Public Property SQLUserName() As String
        Get
            Return PathConfiguration.SQLUserName
        End Get
        Set(ByVal value As String)
            PathConfiguration.SQLUserName = value
        End Set
    End Property

    Public Property SQLPassword() As String
        Get
            Return PathConfiguration.SQLPassword
        End Get
        Set(ByVal value As String)
            PathConfiguration.SQLPassword = value
        End Set
    End Property

    Public Property SQLSymbolLibrary() As String
        Get
            Return PathConfiguration.SQLSymbolLibrary
        End Get
        Set(ByVal value As String)
            PathConfiguration.SQLSymbolLibrary = value
        End Set
    End Property

    Public Property SQLSubSystemLibrary() As String
        Get
            Return PathConfiguration.SQLSubSystemLibrary
        End Get
        Set(ByVal value As String)
            PathConfiguration.SQLSubSystemLibrary = value
        End Set
    End Property

    Public Property SQLEnableLibraryModification() As Boolean
        Get
            Return PathConfiguration.SQLEnableLibraryModification
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.SQLEnableLibraryModification = value
        End Set
    End Property

    Public Property SQLUserConfigurable() As Boolean
        Get
            Return PathConfiguration.SQLUserConfigurable
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.SQLUserConfigurable = value
        End Set
    End Property

    Public Property SQLComponentData() As String
        Get
            Return PathConfiguration.SQLComponentData
        End Get
        Set(ByVal value As String)
            PathConfiguration.SQLComponentData = value
        End Set
    End Property

    Public Property SQLGeometryData() As String
        Get
            Return PathConfiguration.SQLGeometryData
        End Get
        Set(ByVal value As String)
            PathConfiguration.SQLGeometryData = value
        End Set
    End Property

    Public Property SQLHyDrawData() As String
        Get
            Return PathConfiguration.SQLHyDrawData
        End Get
        Set(ByVal value As String)
            PathConfiguration.SQLHyDrawData = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the whole local or corporate SQL profile into the active SQL fields and saves. The
    ''' component, geometry and main database names all take the single local or corporate database
    ''' name.
    ''' </summary>
    Public Property IsSQLLocalData() As Boolean
        Get
            Return PathConfiguration.IsSQLLocalData
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.IsSQLLocalData = value
            If value = True Then
                PathConfiguration.SQLSymbolLibrary = PathConfiguration.LocalSQLSymbolLibrary
                PathConfiguration.SQLSubSystemLibrary = PathConfiguration.LocalSQLSubSystemLibrary
                PathConfiguration.SQLEnableLibraryModification = PathConfiguration.LocalSQLEnableLibraryModification
                PathConfiguration.SQLServerName = PathConfiguration.LocalSQLServerName
                PathConfiguration.SQLUserName = PathConfiguration.LocalSQLUserName
                PathConfiguration.SQLPassword = PathConfiguration.LocalSQLPassword
                PathConfiguration.SQLGeometryData = PathConfiguration.LocalSQLDatabase
                PathConfiguration.SQLHyDrawData = PathConfiguration.LocalSQLDatabase
                PathConfiguration.SQLComponentData = PathConfiguration.LocalSQLDatabase
            Else
                PathConfiguration.SQLSymbolLibrary = PathConfiguration.CorporateSQLSymbolLibrary
                PathConfiguration.SQLSubSystemLibrary = PathConfiguration.CorporateSQLSubSystemLibrary
                PathConfiguration.SQLEnableLibraryModification = PathConfiguration.CorporateSQLEnableLibraryModification
                PathConfiguration.SQLServerName = PathConfiguration.CorporateSQLServerName
                PathConfiguration.SQLUserName = PathConfiguration.CorporateSQLUserName
                PathConfiguration.SQLPassword = PathConfiguration.CorporateSQLPassword
                PathConfiguration.SQLGeometryData = PathConfiguration.CorporateSQLDatabase
                PathConfiguration.SQLHyDrawData = PathConfiguration.CorporateSQLDatabase
                PathConfiguration.SQLComponentData = PathConfiguration.CorporateSQLDatabase
            End If
            SaveConfigFile()
        End Set
    End Property

    Public Property LocalSQLSymbolLibrary() As String
        Get
            Return PathConfiguration.LocalSQLSymbolLibrary
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalSQLSymbolLibrary = value
        End Set
    End Property

    Public Property CorporateSQLSymbolLibrary() As String
        Get
            Return PathConfiguration.CorporateSQLSymbolLibrary
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateSQLSymbolLibrary = value
        End Set
    End Property

    Public Property LocalSQLSubSystemLibrary() As String
        Get
            Return PathConfiguration.LocalSQLSubSystemLibrary
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalSQLSubSystemLibrary = value
        End Set
    End Property

    Public Property CorporateSQLSubSystemLibrary() As String
        Get
            Return PathConfiguration.CorporateSQLSubSystemLibrary
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateSQLSubSystemLibrary = value
        End Set
    End Property

    Public Property LocalSQLEnableLibraryModification() As Boolean
        Get
            Return PathConfiguration.LocalSQLEnableLibraryModification
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.LocalSQLEnableLibraryModification = value
        End Set
    End Property

    Public Property CorporateSQLEnableLibraryModification() As Boolean
        Get
            Return PathConfiguration.CorporateSQLEnableLibraryModification
        End Get
        Set(ByVal value As Boolean)
            PathConfiguration.CorporateSQLEnableLibraryModification = value
        End Set
    End Property

    Public Property LocalSQLDatabase() As String
        Get
            Return PathConfiguration.LocalSQLDatabase
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalSQLDatabase = value
        End Set
    End Property

    Public Property CorporateSQLDatabase() As String
        Get
            Return PathConfiguration.CorporateSQLDatabase
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateSQLDatabase = value
        End Set
    End Property

    Public Property LocalSQLServerName() As String
        Get
            Return PathConfiguration.LocalSQLServerName
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalSQLServerName = value
        End Set
    End Property

    Public Property CorporateSQLServerName() As String
        Get
            Return PathConfiguration.CorporateSQLServerName
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateSQLServerName = value
        End Set
    End Property

    Public Property LocalSQLUserName() As String
        Get
            Return PathConfiguration.LocalSQLUserName
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalSQLUserName = value
        End Set
    End Property

    Public Property CorporateSQLUserName() As String
        Get
            Return PathConfiguration.CorporateSQLUserName
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateSQLUserName = value
        End Set
    End Property

    Public Property LocalSQLPassword() As String
        Get
            Return PathConfiguration.LocalSQLPassword
        End Get
        Set(ByVal value As String)
            PathConfiguration.LocalSQLPassword = value
        End Set
    End Property

    Public Property CorporateSQLPassword() As String
        Get
            Return PathConfiguration.CorporateSQLPassword
        End Get
        Set(ByVal value As String)
            PathConfiguration.CorporateSQLPassword = value
        End Set
    End Property

    Public Property MDToolsSQLServerName() As String
        Get
            Return PathConfiguration.MDToolsSQLServerName
        End Get
        Set(ByVal value As String)
            PathConfiguration.MDToolsSQLServerName = value
        End Set
    End Property

    Public Property MDToolsSQLUserName() As String
        Get
            Return PathConfiguration.MDToolsSQLUserName
        End Get
        Set(ByVal value As String)
            PathConfiguration.MDToolsSQLUserName = value
        End Set
    End Property

    Public Property MDToolsSQLPassword() As String
        Get
            Return PathConfiguration.MDToolsSQLPassword
        End Get
        Set(ByVal value As String)
            PathConfiguration.MDToolsSQLPassword = value
        End Set
    End Property

    ''' <summary>
    ''' These three database-name setters save at once, unlike the MD tools server and login setters
    ''' just above.
    ''' </summary>
    Public Property SQLInchMDToolDatabase() As String
        Get
            Return PathConfiguration.SQLInchMDToolsDataBase
        End Get
        Set(ByVal value As String)
            PathConfiguration.SQLInchMDToolsDataBase = value
            SaveConfigFile()
        End Set
    End Property

    Public Property SQLMMMDToolDatabase() As String
        Get
            Return PathConfiguration.SQLMMMDToolsDataBase
        End Get
        Set(ByVal value As String)
            PathConfiguration.SQLMMMDToolsDataBase = value
            SaveConfigFile()
        End Set
    End Property

    Public Property SQLCommonMDToolDatabase() As String
        Get
            Return PathConfiguration.SQLCommonMDToolsDataBase
        End Get
        Set(ByVal value As String)
            PathConfiguration.SQLCommonMDToolsDataBase = value
            SaveConfigFile()
        End Set
    End Property

    ''' <summary>
    ''' The license properties save Config.xml on every assignment, so setting several of them
    ''' writes the file once per property.
    ''' </summary>
    Public Property LicenseType() As String
        Get
            Return PathConfiguration.LicenseType
        End Get
        Set(ByVal value As String)
            PathConfiguration.LicenseType = value
            SaveConfigFile()
        End Set
    End Property

    Public Property ServerID() As String
        Get
            Return PathConfiguration.ServerID
        End Get
        Set(ByVal value As String)
            PathConfiguration.ServerID = value
            SaveConfigFile()
        End Set
    End Property


    Public Property TotalLicense() As Integer
        Get
            Return PathConfiguration.TotalLicense
        End Get
        Set(ByVal value As Integer)
            PathConfiguration.TotalLicense = value
            SaveConfigFile()
        End Set
    End Property

    Public Property TotalLicenseInUse() As Integer
        Get
            Return PathConfiguration.TotalLicenseInUse
        End Get
        Set(ByVal value As Integer)
            PathConfiguration.TotalLicenseInUse = value
            SaveConfigFile()
        End Set
    End Property

    Public Property ExpiryDate() As String
        Get
            Return PathConfiguration.ExpiryDate
        End Get
        Set(ByVal value As String)
            PathConfiguration.ExpiryDate = value
            SaveConfigFile()
        End Set
    End Property

    Public Property TrialExpiryDate() As String
        Get
            Return PathConfiguration.TrialExpiryDate
        End Get
        Set(ByVal value As String)
            PathConfiguration.TrialExpiryDate = value
            SaveConfigFile()
        End Set
    End Property

    ''' <summary>
    ''' Plain data class that XmlSerializer reads from and writes to Config.xml. The field
    ''' initializers are the values used for any element missing from the file and for a fresh
    ''' PathConfig, e.g. stand-alone locking, a Circle port symbol and IsNewlyInstalled set to True.
    ''' </summary>
    Public Class PathConfig
        Private mvarLockComputerName As String = String.Empty
        ''' <summary>
        ''' Integer behind LockIsStandAlone; 1 means stand-alone, matching the "1" test in
        ''' CUtility.LockIsStandAlone.
        ''' </summary>
        Private mvrIsStandAlone As Integer = 1
        Private mvrLockServerPort As String = 8085
        Private mvrProductSerialNumber As String = "CAD 2024-Trial"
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
        Private mvrIsLocalDataPermission As Boolean = False
        Private mvrIscorporateDataPermission As Boolean = False
        Private mvrIsLocalData As Boolean = False
        Private mvrMDToolsLibraryPath As String = String.Empty
        Private bolUseMDToolsData As Boolean = False
        Private strQMPassword As String = String.Empty
        Private strQMUserName As String = String.Empty
        Private bolSettingsMigrated As Boolean = False
        Private mvrPortSymbol As String = "Circle"
        Private mvarIsNewlyInstalled As Boolean = True


        Private mvarERPPath As String = String.Empty
        Private mvarERPOnlinePath As String = String.Empty
        Private mvarERPIsOnline As Boolean = False
        Private mvarERPSearchUsingModelCode As Boolean = True
        Private mvarERPColumnName As String = String.Empty


        Private mvarUseMDToolsSQLLibrary As Boolean = False
        ''' <summary>
        ''' False selects file libraries; CUtility routes DataPath, SymbolLibraryPath,
        ''' SubSystemDataPath and the permission flags by this value.
        ''' </summary>
        Private mvarUseSQLLibrary As Boolean = False
        Private mvarSQLServerName As String
        Private mvarSQLUserName As String
        Private mvarSQLPwd As String
        Private mvarSQLSymbolLibraryPath As String
        Private mvarSQLSubSystemDataPath As String
        Private mvarLocalSQLSymbolLibrary As String = String.Empty
        Private mvarMDToolsSQLPassword As String = String.Empty
        Private mvarMDToolsSQLServerName As String = String.Empty
        Private mvarMDToolsSQLUserName As String = String.Empty
        Private mvarCorporateSQLSymbolLibrary As String = String.Empty
        Private mvarLocalSQLSubSystemLibrary As String = String.Empty
        Private mvarCorporateSQLSubSystemLibrary As String = String.Empty
        Private mvarLocalSQLEnableLibraryModification As Boolean = True
        Private mvarCorporateSQLEnableLibraryModification As Boolean = True
        Private mvarLocalSQLDatabase As String = String.Empty
        Private mvarCorporateSQLDatabase As String = String.Empty
        Private mvarLocalSQLServerName As String = String.Empty
        Private mvarCorporateSQLServerName As String = String.Empty
        Private mvarLocalSQLUserName As String = String.Empty
        Private mvarCorporateSQLUserName As String = String.Empty
        Private mvarLocalSQLPassword As String = String.Empty
        Private mvarCorporateSQLPassword As String = String.Empty
        ''' <summary>
        ''' Defaults to the local SQL profile; CUtility.IsSQLLocalData copies whichever profile is
        ''' chosen into the active SQL fields.
        ''' </summary>
        Private mvarIsSQLLocalData As Boolean = True
        Private mvarSQLEnableLibModification As Boolean = True
        Private mvarSQLUserConfigurable As Boolean = False
        Private mvarComponentData As String = "HyDrawData"
        Private mvarGeometryData As String = "HyDrawData"
        Private mvarHyDrawData As String = "HyDrawData"
        Private mvarInchMDToolsDatabase As String = "InchMDToolsLibrary"
        Private mvarMMMDToolsDatabase As String = "MMMDToolsLibrary"
        Private mvarCommonMDToolsDatabase As String = "InchMDToolsLibrary"

        Private mvarLicenseType As String = String.Empty
        Private mvarServerID As String = String.Empty
        Private mvarTotalLicense As Integer = 0
        Private mvarTotalLicenseInUse As Integer = 0
        Private mvarExpiryDate As String = ""
        Private mvarTrialExpiryDate As String = ""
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
            Set(ByVal value As Boolean)
                bolUseMDToolsData = value
            End Set
        End Property
        Public Property MDToolsLibraryPath() As String
            Get
                Return mvrMDToolsLibraryPath
            End Get
            Set(ByVal value As String)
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
        ''' Typed as Integer so the XML holds 0 or 1; CUtility.LockIsStandAlone converts between
        ''' this and a Boolean.
        ''' </summary>
        Public Property LockIsStandAlone() As Integer
            Get
                Return mvrIsStandAlone
            End Get
            Set(ByVal value As Integer)
                mvrIsStandAlone = value
            End Set
        End Property
        ''' <summary>
        ''' Only records the choice; copying the local or corporate paths into the active ones is
        ''' done by CUtility.IsLocalData.
        ''' </summary>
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
        Public Property LockServerPort() As String
            Get
                Return mvrLockServerPort
            End Get
            Set(ByVal value As String)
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
        ''' <summary>
        ''' Active data library path; CUtility.IsLocalData overwrites it with the local or corporate
        ''' path whenever that choice is set.
        ''' </summary>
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

        Public Property TotalLicense() As Integer
            Get
                Return mvarTotalLicense
            End Get
            Set(ByVal value As Integer)
                mvarTotalLicense = value
            End Set
        End Property

        Public Property TotalLicenseInUse() As Integer
            Get
                Return mvarTotalLicenseInUse
            End Get
            Set(ByVal value As Integer)
                mvarTotalLicenseInUse = value
            End Set
        End Property
        Public Property ExpiryDate() As String
            Get
                Return mvarExpiryDate
            End Get
            Set(ByVal value As String)
                mvarExpiryDate = value
            End Set
        End Property
        Public Property TrialExpiryDate() As String
            Get
                Return mvarTrialExpiryDate
            End Get
            Set(ByVal value As String)
                mvarTrialExpiryDate = value
            End Set
        End Property
        Public Property UseMDToolsSQLLibrary() As Boolean
            Get
                Return mvarUseMDToolsSQLLibrary
            End Get
            Set(ByVal value As Boolean)
                mvarUseMDToolsSQLLibrary = value
            End Set
        End Property
        Public Property UseSQLLibrary() As Boolean
            Get
                Return mvarUseSQLLibrary
            End Get
            Set(ByVal value As Boolean)
                mvarUseSQLLibrary = value
            End Set
        End Property
        Public Property IsNewlyInstalled() As Boolean
            Get
                Return mvarIsNewlyInstalled
            End Get
            Set(ByVal value As Boolean)
                mvarIsNewlyInstalled = value
            End Set
        End Property
        Public Property IsSQLLocalData() As Boolean
            Get
                Return mvarIsSQLLocalData
            End Get
            Set(ByVal value As Boolean)
                mvarIsSQLLocalData = value
            End Set
        End Property
        ''' <summary>
        ''' Active SQL server name; CUtility.DataPath returns it in SQL mode, and
        ''' CUtility.IsSQLLocalData overwrites it from the chosen profile.
        ''' </summary>
        Public Property SQLServerName() As String
            Get
                Return mvarSQLServerName
            End Get
            Set(ByVal value As String)
                mvarSQLServerName = value
            End Set
        End Property
        Public Property SQLUserName() As String
            Get
                Return mvarSQLUserName
            End Get
            Set(ByVal value As String)
                mvarSQLUserName = value
            End Set
        End Property

        Public Property SQLPassword() As String
            Get
                Return mvarSQLPwd
            End Get
            Set(ByVal value As String)
                mvarSQLPwd = value
            End Set
        End Property
        Public Property SQLSymbolLibrary() As String
            Get
                Return mvarSQLSymbolLibraryPath
            End Get
            Set(ByVal value As String)
                mvarSQLSymbolLibraryPath = value
            End Set
        End Property
        Public Property SQLSubSystemLibrary() As String
            Get
                Return mvarSQLSubSystemDataPath
            End Get
            Set(ByVal value As String)
                mvarSQLSubSystemDataPath = value
            End Set
        End Property
        ''' <summary>
        ''' Active SQL permission flag; CUtility reads it for IsLocalDataPermission and
        ''' CheckDataWritePermission whenever UseSQLLibrary is True.
        ''' </summary>
        Public Property SQLEnableLibraryModification() As Boolean
            Get
                Return mvarSQLEnableLibModification
            End Get
            Set(ByVal value As Boolean)
                mvarSQLEnableLibModification = value
            End Set
        End Property
        Public Property SQLUserConfigurable() As Boolean
            Get
                Return mvarSQLUserConfigurable
            End Get
            Set(ByVal value As Boolean)
                mvarSQLUserConfigurable = value
            End Set
        End Property
        Public Property SQLComponentData() As String
            Get
                Return mvarComponentData
            End Get
            Set(ByVal value As String)
                mvarComponentData = value
            End Set
        End Property
        Public Property SQLGeometryData() As String
            Get
                Return mvarGeometryData
            End Get
            Set(ByVal value As String)
                mvarGeometryData = value
            End Set
        End Property
        Public Property SQLHyDrawData() As String
            Get
                Return mvarHyDrawData
            End Get
            Set(ByVal value As String)
                mvarHyDrawData = value
            End Set
        End Property
        Public Property LocalSQLSymbolLibrary() As String
            Get
                Return mvarLocalSQLSymbolLibrary
            End Get
            Set(ByVal value As String)
                mvarLocalSQLSymbolLibrary = value
            End Set
        End Property
        Public Property CorporateSQLSymbolLibrary() As String
            Get
                Return mvarCorporateSQLSymbolLibrary
            End Get
            Set(ByVal value As String)
                mvarCorporateSQLSymbolLibrary = value
            End Set
        End Property
        Public Property MDToolsSQLServerName() As String
            Get
                Return mvarMDToolsSQLServerName
            End Get
            Set(ByVal value As String)
                mvarMDToolsSQLServerName = value
            End Set
        End Property
        Public Property MDToolsSQLUserName() As String
            Get
                Return mvarMDToolsSQLUserName
            End Get
            Set(ByVal value As String)
                mvarMDToolsSQLUserName = value
            End Set
        End Property

        Public Property MDToolsSQLPassword() As String
            Get
                Return mvarMDToolsSQLPassword
            End Get
            Set(ByVal value As String)
                mvarMDToolsSQLPassword = value
            End Set
        End Property

        Public Property LocalSQLSubSystemLibrary() As String
            Get
                Return mvarLocalSQLSubSystemLibrary
            End Get
            Set(ByVal value As String)
                mvarLocalSQLSubSystemLibrary = value
            End Set
        End Property

        Public Property CorporateSQLSubSystemLibrary() As String
            Get
                Return mvarCorporateSQLSubSystemLibrary
            End Get
            Set(ByVal value As String)
                mvarCorporateSQLSubSystemLibrary = value
            End Set
        End Property
        Public Property LocalSQLEnableLibraryModification() As Boolean
            Get
                Return mvarLocalSQLEnableLibraryModification
            End Get
            Set(ByVal value As Boolean)
                mvarLocalSQLEnableLibraryModification = value
            End Set
        End Property
        Public Property CorporateSQLEnableLibraryModification() As Boolean
            Get
                Return mvarCorporateSQLEnableLibraryModification
            End Get
            Set(ByVal value As Boolean)
                mvarCorporateSQLEnableLibraryModification = value
            End Set
        End Property
        Public Property LocalSQLDatabase() As String
            Get
                Return mvarLocalSQLDatabase
            End Get
            Set(ByVal value As String)
                mvarLocalSQLDatabase = value
            End Set
        End Property
        Public Property CorporateSQLDatabase() As String
            Get
                Return mvarCorporateSQLDatabase
            End Get
            Set(ByVal value As String)
                mvarCorporateSQLDatabase = value
            End Set
        End Property
        Public Property LocalSQLServerName() As String
            Get
                Return mvarLocalSQLServerName
            End Get
            Set(ByVal value As String)
                mvarLocalSQLServerName = value
            End Set
        End Property
        Public Property CorporateSQLServerName() As String
            Get
                Return mvarCorporateSQLServerName
            End Get
            Set(ByVal value As String)
                mvarCorporateSQLServerName = value
            End Set
        End Property
        Public Property LocalSQLUserName() As String
            Get
                Return mvarLocalSQLUserName
            End Get
            Set(ByVal value As String)
                mvarLocalSQLUserName = value
            End Set
        End Property
        Public Property CorporateSQLUserName() As String
            Get
                Return mvarCorporateSQLUserName
            End Get
            Set(ByVal value As String)
                mvarCorporateSQLUserName = value
            End Set
        End Property
        Public Property LocalSQLPassword() As String
            Get
                Return mvarLocalSQLPassword
            End Get
            Set(ByVal value As String)
                mvarLocalSQLPassword = value
            End Set
        End Property
        Public Property CorporateSQLPassword() As String
            Get
                Return mvarCorporateSQLPassword
            End Get
            Set(ByVal value As String)
                mvarCorporateSQLPassword = value
            End Set
        End Property
        Public Property SQLInchMDToolsDataBase() As String
            Get
                Return mvarInchMDToolsDatabase
            End Get
            Set(ByVal value As String)
                mvarInchMDToolsDatabase = value
            End Set
        End Property
        Public Property SQLMMMDToolsDataBase() As String
            Get
                Return mvarMMMDToolsDatabase
            End Get
            Set(ByVal value As String)
                mvarMMMDToolsDatabase = value
            End Set
        End Property
        Public Property SQLCommonMDToolsDataBase() As String
            Get
                Return mvarCommonMDToolsDatabase
            End Get
            Set(ByVal value As String)
                mvarCommonMDToolsDatabase = value
            End Set
        End Property
        Public Property LicenseType() As String
            Get
                Return mvarLicenseType
            End Get
            Set(ByVal value As String)
                mvarLicenseType = value
            End Set
        End Property
        Public Property ServerID() As String
            Get
                Return mvarServerID
            End Get
            Set(ByVal value As String)
                mvarServerID = value
            End Set
        End Property
    End Class
End Class
