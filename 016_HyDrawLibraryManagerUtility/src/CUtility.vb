Imports System
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.Reflection.Assembly
Imports System.Globalization
Imports VestLocalization
Imports System.Windows.forms
Imports System.Drawing
''' <summary>
''' Holds one PathConfig loaded from an XML file by the constructor and exposes it through wrapper
''' properties. The path, lock, language, serial and MD tools setters save the whole file at once
''' through SaveConfigFile. The SQL and first-use setters only change memory until a caller invokes
''' SaveConfigFile. Everything else is either a fixed product value or a shared string, file or form
''' helper that does not touch the stored configuration.
''' </summary>
<System.Runtime.InteropServices.ProgId("CUtility_NET.CUtility")> Public Class CUtility
    'Local variable(s) to hold property value(s)
    Private mvarApplicationType As String 'local copy
    Private mvarLockLicenseFileName As String
    Private mvarLockIsStandAlone As String
    Private mvarLockLicenseFilePath As String
    Private mvarLockComputerName As String
    Private mvarLockHyDrawFeatureName As String
    Private mvarLockHyDrawVersion As String
    Private mvarEmailAddressProductActivate As String
    Private mvarHyDrawPaymentPage As String

    ''' <summary>
    ''' Set only by ReadConfig, which both constructors call. It is Nothing when the config file
    ''' could not be opened, and in that case every wrapper property that reads or writes it throws
    ''' NullReferenceException.
    ''' </summary>
    Private PathConfiguration As PathConfig
    'ShowCount
    Private Const TotalSymbolsAllowedIndemo As Integer = 10
    Private Const TotalComponentsAllowedIndemo As Integer = 5
    Private oResmanager As ResManager


    ''' <summary>
    ''' Built on LocalSettingsPath, so each access repeats the write probe and, if needed, the
    ''' per-user fallback.
    ''' </summary>
    Public ReadOnly Property DefaultResourcePath() As String
        Get
            Return LocalSettingsPath + "\Resources\English"
        End Get
    End Property

    Public ReadOnly Property HyDrawResourcePath() As String
        Get
            Return LocalSettingsPath + "\Resources"
        End Get
    End Property

    Public ReadOnly Property HyDrawPaymentPage() As String
        Get
            Return "http://www.northbridge.example/HyDrawV600Buy.asp"
        End Get
    End Property
    Public ReadOnly Property EmailAddressProductActivate() As String
        Get
            Return "Support@northbridge.example"
        End Get
    End Property
    Public ReadOnly Property LockHyDrawVersion() As String
        Get
            Return "HLM2024"
        End Get
    End Property
    Public ReadOnly Property LockHyDrawFeatureName() As String
        Get
            Return "HLM"
        End Get
    End Property

    ''' <summary>
    ''' Like the other persisted settings, assigning a value rewrites the whole config file right
    ''' away, including any unsaved SQL changes held in PathConfiguration.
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
    ''' Built on GlobalSettingsPath, not LocalSettingsPath, so the licence folder never moves to the
    ''' per-user fallback location.
    ''' </summary>
    Public ReadOnly Property LockLicenseFilePath() As String
        Get
            Return GlobalSettingsPath & "\LicCode"
        End Get
    End Property

    ''' <summary>
    ''' Only joins the common application data folder with a fixed subfolder; it neither checks nor
    ''' creates the folder.
    ''' </summary>
    Public ReadOnly Property GlobalSettingsPath() As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Northbridge\Hydraw Library Manager 2024"
        End Get
    End Property

    ''' <summary>
    ''' Chooses the folder where settings files live. The common folder is used if a file can be
    ''' opened for writing there, otherwise the per-user folder is used. It does no caching, so
    ''' every property that calls it repeats the probe and its file side effects.
    ''' </summary>
    Public ReadOnly Property LocalSettingsPath() As String
        Get
            Dim AllUsersPath As String = GlobalSettingsPath
            Try
                ' The write probe: opening a StreamWriter creates DocSettings.xml, or empties it
                ' if it exists, and throws if the folder is missing or not writable. Either
                ' failure sends control to the fallback below.
                Dim DocSettings As New StreamWriter(AllUsersPath & "\DocSettings.xml")
                DocSettings.Close()
                DocSettings.Dispose()
                DocSettings = Nothing
                Return GlobalSettingsPath
            Catch ex As Exception
                ' The per-user folder has the same subfolder layout as the common one, under the
                ' roaming ApplicationData folder.
                Dim PersnalPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Northbridge\Hydraw Library Manager 2024"
                If Not IO.Directory.Exists(PersnalPath) Then
                    IO.Directory.CreateDirectory(PersnalPath)
                End If
                ' Seeds each required file. CopyFileToLocal keeps an existing per-user copy or
                ' copies the common one. Only when both are absent, or the copy fails, is the
                ' default text embedded in the assembly resources written out.
                If Not CopyFileToLocal("Config.xml", PersnalPath, AllUsersPath) Then
                    IO.File.WriteAllText(PersnalPath + "\Config.xml", My.Resources.Config)
                End If
                If Not CopyFileToLocal("Settings.xml", PersnalPath, AllUsersPath) Then
                    IO.File.WriteAllText(PersnalPath + "\Settings.xml", My.Resources.Settings)
                End If
                If Not CopyFileToLocal("ConnectionLineProperty.xml", PersnalPath, AllUsersPath) Then
                    IO.File.WriteAllText(PersnalPath + "\ConnectionLineProperty.xml", My.Resources.ConnectionLineProperty)
                End If
                Return PersnalPath
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns True if the file already exists in LocalPath or was just copied there from
    ''' CommonPath. It returns False if CommonPath has no such file or any IO call throws. The copy
    ''' never overwrites, so a per-user file always wins over the common one.
    ''' </summary>
    Private Function CopyFileToLocal(ByVal FileName As String, ByVal LocalPath As String, ByVal CommonPath As String) As Boolean
        Try
            If Not IO.File.Exists(LocalPath + "\" + FileName) Then
                If IO.File.Exists(CommonPath + "\" + FileName) Then
                    IO.File.Copy(CommonPath + "\" + FileName, LocalPath + "\" + FileName)
                    Return True
                End If
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Like the other settings file properties below, the folder part comes from LocalSettingsPath,
    ''' so the returned path can switch between the common and per-user folder depending on write
    ''' access at the moment of the call.
    ''' </summary>
    Public ReadOnly Property PartsLsitSettingsFile() As String
        Get
            Return LocalSettingsPath & "\PartsListSettings.xml"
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
    ''' <summary>
    ''' Stored as an Integer in PathConfig. The getter converts it to text, and the setter's CInt
    ''' throws InvalidCastException for non-numeric text: "1234" stores 1234, "abc" throws before
    ''' anything is saved.
    ''' </summary>
    Public Property LockServerPort() As String
        Get
            Return PathConfiguration.LockServerPort
        End Get
        Set(ByVal value As String)
            PathConfiguration.LockServerPort = CInt(value)
            SaveConfigFile()
        End Set
    End Property
    ''' <summary>
    ''' PathConfig stores this as an Integer, so the getter sees its text form. "1" gives True, "0"
    ''' gives False, and any other value such as "2" also gives True. The setter's "1"/"0" strings
    ''' are converted back to Integer on assignment.
    ''' </summary>
    Public Property LockIsStandAlone() As Boolean
        Get
            Dim i As String = PathConfiguration.LockIsStandAlone
            If Trim(i) = "1" Then
                Return True
            ElseIf Trim(i) = "0" Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            Dim tmpstr As String
            If value = True Then
                tmpstr = "1"
            Else
                tmpstr = "0"
            End If
            PathConfiguration.LockIsStandAlone = tmpstr
            SaveConfigFile()
        End Set
    End Property
    Public ReadOnly Property LockLicenseFileName() As String
        Get
            Return "HLM Lic Code.txt"
        End Get
    End Property
    Public ReadOnly Property ProductName() As String
        Get
            Return "Hydraw Library Manager"
        End Get
    End Property
    Public ReadOnly Property ProductVersion() As String
        Get
            Return CProductVersion
        End Get
    End Property
    Public ReadOnly Property ProductBuildVersion() As String
        Get
            Return CProductBuildVersion
        End Get
    End Property
    Public ReadOnly Property ReleaseYear() As String
        Get
            Return "2024"
        End Get
    End Property
    Public ReadOnly Property IsRelease() As Boolean
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property HyDrawV500ReleaseData() As Date
        Get
            Dim tmpDate As Date = #4/9/2010 7:00:00 PM#
            Return tmpDate
        End Get
    End Property

    Public ReadOnly Property CompanyName() As String
        Get
            Return "Northbridge, Inc."
        End Get
    End Property

    Public ReadOnly Property CopyRightInfo() As String
        Get
            Return CCopyRightInfo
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

    ''' <summary>
    ''' Persisted immediately, like the lock setters; the same holds for QMUserName, QMPassword,
    ''' MDToolLibraryPath, Language, DataPath, SymbolLibraryPath, SubSystemDataPath and
    ''' ProductSerialNo below.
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

    Public Property QMPassword() As String
        Get
            Return PathConfiguration.QMPassword
        End Get
        Set(ByVal value As String)
            PathConfiguration.QMPassword = value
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

    Public Property Language() As String
        Get
            Return PathConfiguration.HLMLanguage
        End Get
        Set(ByVal value As String)
            PathConfiguration.HLMLanguage = value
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
    ''' <summary>
    ''' PathConfig.SymbolLibraryPath reads and writes the SQL or the file-based field depending on
    ''' UseSQLLibrary, so this value changes when that flag is switched.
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
    ''' Backed by the same UseSQLLibrary switch in PathConfig as SymbolLibraryPath, so in SQL mode
    ''' this returns the same value as SQLSubSystemLibrary.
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
    ''' From here on, the SQL and first-use setters change PathConfiguration only in memory. A
    ''' caller must call SaveConfigFile afterwards, or the change is lost when the object is
    ''' discarded, unless a persisted setter happens to save it first.
    ''' </summary>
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
        Set(ByVal Value As Boolean)
            PathConfiguration.SQLUserConfigurable = Value
        End Set
    End Property

    Public Property UseSQLLibrary() As Boolean
        Get
            Return PathConfiguration.UseSQLLibrary
        End Get
        Set(ByVal Value As Boolean)
            PathConfiguration.UseSQLLibrary = Value
        End Set
    End Property

    Public Property SQLUserName() As String
        Get
            Return PathConfiguration.SQLUserName
        End Get
        Set(ByVal Value As String)
            PathConfiguration.SQLUserName = Value
        End Set
    End Property

    Public Property SQLPassword() As String
        Get
            Return PathConfiguration.SQLPassword
        End Get
        Set(ByVal Value As String)
            PathConfiguration.SQLPassword = Value
        End Set
    End Property
    Public Property SQLServerName() As String
        Get
            Return PathConfiguration.SQLServerName
        End Get
        Set(ByVal Value As String)
            PathConfiguration.SQLServerName = Value
        End Set
    End Property

    Public Property SQLSymbolLibrary() As String
        Get
            Return PathConfiguration.SQLSymbolLibrary
        End Get
        Set(ByVal Value As String)
            PathConfiguration.SQLSymbolLibrary = Value
        End Set
    End Property

    Public Property SQLSubSystemLibrary() As String
        Get
            Return PathConfiguration.SQLSubSystemLibrary
        End Get
        Set(ByVal Value As String)
            PathConfiguration.SQLSubSystemLibrary = Value
        End Set
    End Property

    Public Property IsFirstUse() As Boolean
        Get
            Return PathConfiguration.UseFirstTime
        End Get
        Set(ByVal Value As Boolean)
            PathConfiguration.UseFirstTime = Value
        End Set
    End Property


    ''' <summary>
    ''' Checks the set of paths that the current mode needs. In SQL mode, the server name and both
    ''' SQL library folders must be non-blank, and both folders must exist. In file mode, the data,
    ''' symbol and subsystem paths must be non-blank and exist. Any exception, such as Trim on a
    ''' setting that is Nothing, counts as invalid rather than being passed on.
    ''' </summary>
    Public Function IsValidLibraryPaths() As Boolean
        Try
            If UseSQLLibrary Then
                If SQLServerName.Trim() = String.Empty Then
                    Return False
                End If
                If SQLSymbolLibrary.Trim() = String.Empty Then
                    Return False
                End If
                If SQLSubSystemLibrary.Trim() = String.Empty Then
                    Return False
                End If

                ' The SQL library settings are folder paths too, so they are checked with
                ' Directory.Exists just like the file-mode paths.
                If Not Directory.Exists(SQLSymbolLibrary) Then
                    Return False
                End If

                If Not Directory.Exists(SQLSubSystemLibrary) Then
                    Return False
                End If
            Else
                ' UseSQLLibrary is False in this branch, so SymbolLibraryPath and
                ' SubSystemDataPath resolve to PathConfig's file-based fields, not the SQL ones.
                If DataPath.Trim() = String.Empty Then
                    Return False
                End If
                If SymbolLibraryPath.Trim() = String.Empty Then
                    Return False
                End If
                If SubSystemDataPath.Trim() = String.Empty Then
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
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Property SQLComponentData() As String
        Get
            Return PathConfiguration.SQLComponentData
        End Get
        Set(ByVal Value As String)
            PathConfiguration.SQLComponentData = Value
        End Set
    End Property

    Public Property SQLGeometryData() As String
        Get
            Return PathConfiguration.SQLGeometryData
        End Get
        Set(ByVal Value As String)
            PathConfiguration.SQLGeometryData = Value
        End Set
    End Property

    Public Property SQLHyDrawData() As String
        Get
            Return PathConfiguration.SQLHyDrawData
        End Get
        Set(ByVal Value As String)
            PathConfiguration.SQLHyDrawData = Value
        End Set
    End Property


    Public Function IsFileExist(ByVal FilePath As String) As Boolean
        Return IO.File.Exists(FilePath)
    End Function
    Public Function IsFolderExist(ByVal folderPath As String) As Boolean
        Return IO.Directory.Exists(folderPath)
    End Function
    ''' <summary>
    ''' Removes every trailing backslash by recursing one character at a time, so "C:\a\\" becomes
    ''' "C:\a". A string with no trailing backslash is returned as is.
    ''' </summary>
    Public Function UnqualifyPath(ByVal strPath As String) As String
        Dim strNewPath As String
        If Right(strPath, 1) = "\" Then
            strNewPath = Left(strPath, Len(strPath) - 1)
            UnqualifyPath = UnqualifyPath(strNewPath)
        Else
            UnqualifyPath = strPath
        End If
    End Function
    ''' <summary>
    ''' Doubles each single quote and wraps the result in single quotes, giving a SQL string
    ''' literal: it's becomes 'it''s'.
    ''' </summary>
    Public Function AddQuotes(ByVal strVal As String) As String
        AddQuotes = "'" & Replace(strVal, "'", "''") & "'"
    End Function
    ''' <summary>
    ''' Reads the config from ConfigFile, so building any CUtility runs the LocalSettingsPath probe
    ''' and may create per-user files.
    ''' </summary>
    Public Sub New()
        ReadConfig()
    End Sub
    ''' <summary>
    ''' Reads from the given file only if it exists, otherwise from ConfigFile. The setters still
    ''' save to ConfigFile unless SaveConfigFile is called with this same path.
    ''' </summary>
    Public Sub New(ByVal UserSpecifiedPath As String)
        ReadConfig((UserSpecifiedPath))
    End Sub
    ''' <summary>
    ''' Returns the text after the last backslash: "C:\a\b.txt" gives "b.txt", and a path ending in
    ''' a backslash gives "". Forward slashes are not treated as separators.
    ''' </summary>
    Public Function GetFileName(ByVal FilePath As String) As String
        Dim FileName As String = String.Empty

        If Trim(FilePath) = "" Then
            Return ""
        End If

        ' String array to hold the temp file path
        Dim tempFilePath As Object

        tempFilePath = Split(FilePath, "\")
        Return tempFilePath(UBound(tempFilePath))
    End Function

    ''' <summary>
    ''' Cuts off as many characters as GetFileExt returns, so "b.tar.gz" gives "b.tar" and "readme"
    ''' stays "readme". Any folder part in the input is kept.
    ''' </summary>
    Public Function GetFileNameWithOutExt(ByVal FileName As String) As String
        If Trim(FileName) = "" Then
            Return ""
        End If
        'Extract only Name of the File 
        Dim tempExt, FileNameWithOutExt As String
        tempExt = GetFileExt(FileName)
        FileNameWithOutExt = Left(FileName, Len(FileName) - Len(tempExt))

        Return FileNameWithOutExt
    End Function

    ''' <summary>
    ''' Rebuilds the input from every backslash-separated part except the last, each followed by a
    ''' backslash: "C:\a\b.txt" gives "C:\a\", and a name with no backslash gives "".
    ''' </summary>
    Public Function GetFolderPath(ByVal FilePath As String) As String
        If Trim(FilePath) = "" Then
            Return ""
        End If

        Dim tempFilePath As Object
        Dim I As Short
        tempFilePath = Split(FilePath, "\")

        GetFolderPath = ""

        ' Extract folder path from file path
        For I = 0 To UBound(tempFilePath) - 1
            GetFolderPath = GetFolderPath & tempFilePath(I) & "\"
        Next I
    End Function
    ''' <summary>
    ''' Returns a dot plus the text after the last dot, or "" when there is no dot: "a.b.c" gives
    ''' ".c", "name" gives "", and "name." gives ".".
    ''' </summary>
    Public Function GetFileExt(ByVal FileName As String) As String
        If Trim(FileName) = "" Then
            Return ""
        End If

        Dim tempFilename As Object
        tempFilename = Split(FileName, ".")

        ' Extract the extension from the file name
        If UBound(tempFilename) > 0 Then
            GetFileExt = "." & tempFilename(UBound(tempFilename))
        Else
            GetFileExt = ""
        End If
    End Function
    ''' <summary>
    ''' Turns a database null into ""; any other value goes through VB's implicit conversion to
    ''' String.
    ''' </summary>
    Public Function isNullThenBlank(ByVal strVal As Object) As String
        If IsDBNull(strVal) Then
            isNullThenBlank = ""
        Else
            isNullThenBlank = strVal
        End If
    End Function
    ''' <summary>
    ''' Formats with the en-US number format, so the decimal separator is always a period: 1234.5
    ''' gives "1234.5" whatever the current culture is.
    ''' </summary>
    Public Function ConvertToEnUSLocale(ByVal strVal As Double) As String
        Dim tmpCultureInfo As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")
        Return strVal.ToString(tmpCultureInfo.NumberFormat)
    End Function
    ''' <summary>
    ''' Val reads the leading numeric part of the text, always using a period as the decimal
    ''' separator and ignoring culture: "12.5mm" gives 12.5 and "abc" gives 0. The value is then
    ''' formatted and parsed back in the current culture, so under a comma culture 12.5 goes to
    ''' "12,5" and back to 12.5.
    ''' </summary>
    Public Function ConvertToCurrentLocale(ByVal strVal As String) As Double
        Dim tmpCultureInfo As CultureInfo = CultureInfo.CurrentCulture
        Dim tmpValue As Double
        Dim rVal As String
        tmpValue = Val(strVal)
        rVal = tmpValue.ToString(tmpCultureInfo.NumberFormat)
        Return CDbl(rVal)
    End Function


#Region "Code to Read and Write Configuration file"
    ''' <summary>
    ''' Creates a full CUtility, which reads Config.xml, only to find where Settings.xml lives.
    ''' Badly formed XML yields a default Settings. Opening the reader is outside the Try, so a
    ''' missing file throws to the caller.
    ''' </summary>
    Public Shared Function ReadApplicationSetting() As Settings
        Dim PathSetting As Settings = Nothing
        Dim tmpPathSetting As Settings = Nothing
        Dim OUtility As New CUtility
        Dim PathConfigSer As New XmlSerializer(GetType(Settings))
        Dim sPathConfigFile As String = OUtility.SettingsFile
        Dim PathConfig As New StreamReader(sPathConfigFile)
        Try
            tmpPathSetting = PathConfigSer.Deserialize(PathConfig)
        Catch ex As Exception
            tmpPathSetting = New Settings()
        End Try
        PathConfig.Close()
        PathConfigSer = Nothing
        PathConfig = Nothing
        Return tmpPathSetting
    End Function

    ''' <summary>
    ''' Reads the file written by SaveConnectionSettings, whose layout is authentication flag,
    ''' semicolon, proxy flag, semicolon, then a run of 8-character bit groups. Returns False on any
    ''' exception, such as a missing file or too few fields. Some ByRef outputs may already be set
    ''' when that happens.
    ''' </summary>
    Public Function ReadProxySettings(ByRef host As String, ByRef port As String, ByRef username As String, ByRef password As String, ByRef IsProxyConnection As Boolean, ByRef IsAuthRequired As Boolean) As Boolean
        Dim RValue As Boolean
        Dim ProxySetting As String = LocalSettingsPath & "\ProxySettings.dat"

        Try
            Dim results As String
            Dim reader As New StreamReader(ProxySetting)
            results = reader.ReadToEnd()
            reader.Close()

            Dim fields As String()
            fields = results.Split(New Char() {";"c})

            ' The text field is compared with a number by implicit conversion: "0" gives False and
            ' any other number gives True. Non-numeric text throws and makes the function return
            ' False.
            If fields(0) = 0 Then
                IsAuthRequired = False
            Else
                IsAuthRequired = True
            End If

            If fields(1) = 0 Then
                IsProxyConnection = False
            Else
                IsProxyConnection = True
            End If


            ' Turns the bit groups back into the original "host;port;user;password*" text. The
            ' line breaks written after the bits leave fewer than eight characters at the end, so
            ' that final Substring throws and the decoder's catch returns what it has decoded so
            ' far.
            results = ConvertBinaryToHex(fields(2))
            fields = results.Split(New Char() {";"c}, 4)
            host = fields(0)
            port = fields(1)
            username = fields(2)
            ' The password is the rest of the text up to the closing asterisk, so it may hold
            ' semicolons and asterisks. For the other values to read back unchanged, host, port
            ' and user name must contain no semicolon.
            password = fields(3).Substring(0, fields(3).LastIndexOf("*"c))
            RValue = True
        Catch ex As Exception
            RValue = False
        End Try
        Return RValue
    End Function
    ''' <summary>
    ''' Writes the two flags as "1;" or "0;", then the connection text with each character written
    ''' as eight binary digits. The file is overwritten each time. Returns False if writing fails,
    ''' True otherwise.
    ''' </summary>
    Public Function SaveConnectionSettings(ByVal IsAuTh As Boolean, ByVal IsProxy As Boolean, ByVal Host As String, ByVal Port As String, ByVal UserName As String, ByVal Password As String)
        Dim ProxySetting As String = LocalSettingsPath & "\ProxySettings.dat"

        Dim tmpString As String = String.Empty
        If IsAuTh Then
            tmpString &= 1 & ";"
        Else
            tmpString &= 0 & ";"
        End If

        If IsProxy Then
            tmpString &= 1 & ";"
        Else
            tmpString &= 0 & ";"
        End If

        ' The asterisk marks the end of the password, and ReadProxySettings reads up to the last one.
        Dim DataString As String = (Host) & ";" & (Port) & ";" & (UserName) & ";" & (Password) & "*"

        Dim ConDatapair As String = String.Empty
        For i As Integer = 0 To DataString.Length - 1
            ' Asc gives the character code and LongToBinary gives 64 bits grouped by byte. Keeping
            ' the last eight characters keeps only the low byte, so "A" (65) becomes "01000001",
            ' and a code above 255 loses its upper bits.
            Dim BinaryString As String = LongToBinary(Asc(DataString.Substring(i, 1)), True)
            ConDatapair &= BinaryString.Substring(BinaryString.Length - 8)
        Next
        tmpString &= ConDatapair
        Try
            Using sw As StreamWriter = New StreamWriter(ProxySetting, False)
                ' WriteLine adds its own line break after the explicit CR LF, so the file ends
                ' with two line breaks; the reader's decoder drops them as described above.
                sw.WriteLine(tmpString & vbCr & vbLf)
                sw.Close()
            End Using
        Catch Ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reads the input eight characters at a time and turns each group into the character with that
    ''' code: "01000001" gives 65, which gives "A". It returns the characters decoded before any
    ''' exception, such as a short trailing group or a code Chr rejects.
    ''' </summary>
    Private Function ConvertBinaryToHex(ByVal Str As String) As String
        Dim output As String = String.Empty
        Try
            For index As Integer = 0 To Str.Length - 1 Step 8
                Dim binary_string As String
                binary_string = Str.Substring(index, 8)
                Dim value As Long
                value = BinaryToLong(binary_string)
                output &= Chr(CInt(value))
            Next

        Catch ex As Exception
            Return output
        End Try
        Return output
    End Function
    ''' <summary>
    ''' Formats the value as 16 hex digits and then expands each digit into four bits, most
    ''' significant first: 65 becomes "...0000 0100 0001" in bit form. A negative Long already
    ''' prints as 16 two's-complement digits, so the padding leaves it unchanged.
    ''' </summary>
    Private Function LongToBinary(ByVal long_value As Long,
    Optional ByVal separate_bytes As Boolean = True) _
As String

        ' Force into 16 hex characters.
        Dim hex_string As String = long_value.ToString("X")
        hex_string = hex_string.PadLeft(16, "0"c)

        Dim result As String = ""

        ' Process the data by groups of bits.
        For i As Integer = 0 To 15
            ' Convert the next hex digit into an integer.
            Dim value As Integer = Integer.Parse( _
                hex_string.Substring(i, 1), _
                Globalization.NumberStyles.HexNumber)

            ' Build the bits of this digit.
            Dim test As Integer = 8
            Dim bits As String = ""
            For j As Integer = 0 To 3
                If (value And test) <> 0 Then
                    bits &= "1"
                Else
                    bits &= "0"
                End If
                ' The test mask goes 8, 4, 2, 1, so the bits of each hex digit come out most
                ' significant first.
                test \= 2
            Next
            result &= bits
        Next

        ' Add space between bytes if desired.
        If separate_bytes Then
            Dim new_result As String = ""
            ' Cuts the 64 bits into eight 8-bit groups, each followed by a space; the last space
            ' is then removed, giving 71 characters.
            For i As Integer = 0 To result.Length - 8 Step 8
                new_result &= result.Substring(i, 8) & " "
            Next i
            result = new_result.Substring(0,
                new_result.Length - 1)
        End If

        Return result
    End Function
    ''' <summary>
    ''' Reverses LongToBinary: it strips an "&amp;B" prefix and all spaces, pads to 64 characters,
    ''' and reads 16 groups of four bits into hex digits. Any character other than "1" counts as 0.
    ''' Only the leftmost 64 characters are read if the input is longer.
    ''' </summary>
    Private Function BinaryToLong(ByVal binary_value As String) As Long
        ' Remove white space.
        binary_value = binary_value.Trim().ToUpper()

        ' Remove an initial "&B".
        If binary_value.StartsWith("&B") Then
            binary_value = binary_value.Substring(2)
        End If

        ' Remove any spaces in the middle of the string.
        binary_value = binary_value.Replace(" ", "")

        ' Add leading 0s to make the string
        ' 64 characters long.
        binary_value = binary_value.PadLeft(64, "0"c)

        ' Process the data by groups of 4 bits.
        Dim hex_digits As String = ""
        For group As Integer = 0 To 15
            ' Get the group's value.
            Dim value As Integer = 0
            Dim test As Integer = 1
            ' Walking from the rightmost character of the group with the weight doubling gives
            ' weights 1, 2, 4, 8, so "0100" gives 4 and "0001" gives 1; together they form hex 41,
            ' which is 65.
            For bit As Integer = 3 To 0 Step -1
                Dim bit_char As String =
                    binary_value.Substring(group * 4 + bit, 1)
                If bit_char.Equals("1") Then value += test
                test *= 2
            Next bit

            ' Convert the value into a hex digit and add it.
            hex_digits &= value.ToString("X")
        Next group

        ' Convert the hex digits into a long.
        Return Long.Parse(hex_digits, Globalization.NumberStyles.HexNumber)
    End Function

    ''' <summary>
    ''' Works out the ID that follows CurrentID. A blank ID gives "1", and a plain integer is
    ''' incremented ("9" gives "10"). Otherwise the ID is split into a prefix and a trailing part: a
    ''' numeric tail is stepped and a letter tail is advanced with carry into the prefix. CurrentID
    ''' must not be Nothing, because Trim would throw.
    ''' </summary>
    Public Shared Function GetNewItemID(ByVal CurrentID As String) As String

        Dim sItemID As String
        sItemID = CurrentID
        Dim lngItemID As Integer = 0
        Dim VValue As Integer = 0

        If sItemID.Trim = String.Empty Then
            Return 1
        End If


        ' Integer.TryParse also accepts signs, so "-3" gives "-2".
        If Integer.TryParse(sItemID, lngItemID) Then
            lngItemID = lngItemID + 1
            Return lngItemID.ToString()
        Else
            Dim FirstPart As String = String.Empty
            Dim SecondPart As String = String.Empty
            ' The arguments are passed crosswise on purpose. SplitText's first output is the
            ' prefix and lands in SecondPart, and its second output is the trailing part and lands
            ' in FirstPart. For "AB12" this gives SecondPart "AB" and FirstPart "12".
            If sItemID.Length > 1 Then
                SplitText(sItemID, SecondPart, FirstPart)
            Else
                FirstPart = sItemID
                SecondPart = String.Empty
            End If

            ' A numeric tail moves away from zero. "AB12" gives "AB13", and "A-5", which splits
            ' into "A" and "-5", gives "A-6".
            If Integer.TryParse(FirstPart, VValue) Then
                If VValue < 0 Then
                    VValue = VValue - 1
                    Return SecondPart + VValue.ToString()
                Else
                    VValue = VValue + 1
                    Return SecondPart + VValue.ToString().PadLeft(If(FirstPart.StartsWith("0"), FirstPart.Length, 0), "0"c)
                End If
            Else

                ' The tail is a single non-digit character here, because SplitText returns just
                ' the last character when no numeric tail exists. Convert.ToChar would throw for a
                ' longer string.
                VValue = Convert.ToInt32(Convert.ToChar(FirstPart))
                ' The fixed en-US culture keeps the Z test independent of culture-specific case
                ' rules. Both "Z" and "z" take the carry branch, and any other character moves to
                ' the next code: "AB" gives "AC", and "#" gives "$".
                If Char.ToUpper(CChar(FirstPart), New System.Globalization.CultureInfo("en-US")) <> "Z" Then
                    VValue = VValue + 1
                    Return SecondPart + Convert.ToChar(VValue)
                Else
                    ' Subtracting 25 wraps the letter back to the start of the alphabet in the
                    ' same case, 90 to 65 and 122 to 97. The carry then goes to the prefix: "AZ"
                    ' gives "BA", "ZZ" gives "ZAA", and a lone "Z" gives "A".
                    VValue = VValue - 25
                    Return ChangeFirstPart(SecondPart) + Convert.ToChar(VValue)
                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Advances the last character of a prefix as a carry. 'A' through 'Y' and 'a' through 'y' step
    ''' to the next letter ("A" gives "B"). A final 'Z' or 'z' gets a new "A" or "a" appended
    ''' instead ("Z" gives "ZA"). Empty prefixes and prefixes ending in any other character come
    ''' back unchanged, so "1Z" becomes "1A".
    ''' </summary>
    Private Shared Function ChangeFirstPart(ByVal FPart As String) As String
        If FPart.Trim <> String.Empty Then
            Dim tmpChar As String = FPart.Substring(FPart.Length - 1)
            Dim ModCode As Integer = Convert.ToInt32(Convert.ToChar(tmpChar))
            If ModCode > 64 And ModCode < 90 Then
                Return FPart.Substring(0, FPart.Length - 1) + Convert.ToChar(ModCode + 1)
            ElseIf ModCode = 90 Then
                Return FPart + "A"
            ElseIf ModCode > 96 And ModCode < 122 Then
                Return FPart.Substring(0, FPart.Length - 1) + Convert.ToChar(ModCode + 1)
            ElseIf ModCode = 122 Then
                Return FPart + "a"
            End If
        End If
        Return FPart
    End Function
    ''' <summary>
    ''' Finds the longest tail of the text that Integer.TryParse accepts and returns the prefix and
    ''' tail. For "AB12" the tails "2" and "12" parse but "B12" does not, so the split is "AB" and
    ''' "12". When even the last character does not parse, the split is simply before that
    ''' character: "AB" gives "A" and "B". Empty text leaves both outputs untouched.
    ''' </summary>
    Public Shared Sub SplitText(ByVal TextToSplit As String, ByRef FisrtPart As String, ByRef Secondpart As String)
        Dim tl As Integer = TextToSplit.Length
        Dim tmpSecondpart As Integer
        For i As Integer = 1 To tl
            Secondpart = TextToSplit.Substring(tl - i)
            FisrtPart = TextToSplit.Substring(0, tl - i)
            If Not Integer.TryParse(Secondpart, tmpSecondpart) Then
                ' Steps back to the last tail that did parse. When i is 1 nothing parsed, so the
                ' one-character split set in this pass is kept as is.
                If i > 1 Then
                    Secondpart = TextToSplit.Substring(tl - (i - 1))
                    FisrtPart = TextToSplit.Substring(0, tl - (i - 1))
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps a balloon name shown in the current UI language back to the enum by comparing it with
    ''' the localized text of each type, in order. Text that matches none of them gives kNone, and
    ''' if two keys translate to the same text the first case wins.
    ''' </summary>
    Public Shared Function GetBalloonTypeIndex(ByVal BalloonTypeString As String) As Settings.EnumBalloonType

        Dim LocRes As New ResManager
        Select Case BalloonTypeString
            Case LocRes.GetString("None")
                Return Settings.EnumBalloonType.kNone
            Case LocRes.GetString("Circle")
                Return Settings.EnumBalloonType.kCircle
            Case LocRes.GetString("Oval")
                Return Settings.EnumBalloonType.kOval
            Case LocRes.GetString("Rectangle")
                Return Settings.EnumBalloonType.kRectangle
            Case LocRes.GetString("Rounded Rectangle")
                Return Settings.EnumBalloonType.kRoundedRectangle
            Case LocRes.GetString("Hexagon")
                Return Settings.EnumBalloonType.kHexagon
            Case Else
                Return Settings.EnumBalloonType.kNone
        End Select

    End Function

#End Region
#Region "Read and Write Configure File"
    ''' <summary>
    ''' Loads PathConfiguration from the caller's file if it exists, otherwise from ConfigFile.
    ''' Badly formed XML gives a PathConfig holding its field defaults. A file that cannot be opened
    ''' makes the outer catch show a message box, and PathConfiguration is left unassigned.
    ''' </summary>
    Private Sub ReadConfig(Optional UserSpecifiedPath As String = "")
        Try
            Dim PathConfigSer As New XmlSerializer(GetType(PathConfig))
            Dim PathConfig As StreamReader
            If UserSpecifiedPath <> String.Empty And IsFileExist(UserSpecifiedPath) Then
                PathConfig = New StreamReader(UserSpecifiedPath)
            Else
                Dim sPathConfigFile As String = ConfigFile
                PathConfig = New StreamReader(sPathConfigFile)
            End If

            Try
                PathConfiguration = PathConfigSer.Deserialize(PathConfig)
            Catch ex As Exception
                PathConfiguration = New PathConfig()
            End Try

            PathConfig.Close()
            PathConfigSer = Nothing
            PathConfig = Nothing
        Catch e As Exception
            MsgBox(e.Message, , "ReadConfig")
        End Try
    End Sub

    ''' <summary>
    ''' Serializes PathConfiguration over the target file, replacing its contents. With no argument
    ''' the target is ConfigFile, resolved through LocalSettingsPath at the time of the call, which
    ''' every persisted setter relies on. With a path, a writer is opened only when the path's
    ''' parent folder exists.
    ''' </summary>
    Public Sub SaveConfigFile(Optional ByVal UserSpecifiedPath As String = "")
        Dim PathConfig As StreamWriter = Nothing
        If UserSpecifiedPath <> String.Empty Then
            If IsFolderExist(System.IO.Directory.GetParent(UserSpecifiedPath).FullName) Then
                PathConfig = New StreamWriter(UserSpecifiedPath)
            Else
                Throw New DirectoryNotFoundException(System.IO.Directory.GetParent(UserSpecifiedPath).FullName)
            End If
        Else
            Dim sPathConfigFile As String = ConfigFile
            PathConfig = New StreamWriter(sPathConfigFile)
        End If

        Dim PathConfigSer As New XmlSerializer(GetType(PathConfig))
        PathConfigSer.Serialize(PathConfig, PathConfiguration)
        PathConfig.Close()
        PathConfigSer = Nothing
        PathConfig = Nothing
    End Sub
#End Region
    ''' <summary>
    ''' The object stored in the config XML. XmlSerializer reads and writes its public read/write
    ''' properties, and the field initializers below are the values any missing element or failed
    ''' read leaves in place.
    ''' </summary>
    Public Class PathConfig

        'Local variable(s) to hold property value(s)
        Private mvarDataLibraryPath As String = Nothing 'local copy

        Private mvarLockComputerName As String = Nothing 'local copy
        ''' <summary>
        ''' Stored as an Integer, with 1 meaning stand-alone. CUtility.LockIsStandAlone converts
        ''' between this value and a Boolean.
        ''' </summary>
        Private mvrIsStandAlone As Integer = 1


        Private mvrLockServerPort As Integer
        Private mvrProductSerialNumber As String = "000000"
        Private mvrSolenoidNamingStyle As String = Nothing
        Private mvrSymbolLibraryPath As String = Nothing
        Private mvrsubSystemDataPath As String = Nothing
        Private mvrLockAppId As String = Nothing 'local copy
        Private mvrMDToolsLibraryPath As String = Nothing
        Private bolUseMDToolsData As Boolean = False
        Private strQMPassword As String 'local copy


        Private strQMUserName As String 'local copy

        Private mvrHLMLanguage As String = String.Empty
        Private mvarUseSQLLibrary As Boolean = False
        Private mvarSQLServerName As String
        Private mvarSQLUserName As String
        Private mvarSQLPwd As String

        Private mvarUseFirstTime As Boolean = False
        Private mvarSQLSymbolLibraryPath As String = Nothing
        Private mvarSQLSubSystemDataPath As String = Nothing

        Private mvarSQLUserConfigurable As Boolean = False
        Private mvarSQLEnableLibModification As Boolean = True
        Private mvarComponentData As String = "HyDrawData"
        Private mvarGeometryData As String = "HyDrawData"
        Private mvarHyDrawData As String = "HyDrawData"


#Region "Hard coded path Property"
        Public Property QMUserName() As String
            Get
                Return strQMUserName
            End Get
            Set(ByVal value As String)

                strQMUserName = value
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


        Public Property DataLibraryPath() As String
            Get
                Return mvarDataLibraryPath
            End Get
            Set(ByVal value As String)
                mvarDataLibraryPath = value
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


        Public Property LockServerPort() As Integer
            Get
                Return mvrLockServerPort

            End Get
            Set(ByVal value As Integer)

                mvrLockServerPort = value
            End Set
        End Property


        Public Property HLMLanguage() As String
            Get
                Return mvrHLMLanguage

            End Get
            Set(ByVal value As String)

                mvrHLMLanguage = value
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
        ''' Reads and writes the SQL subsystem field while UseSQLLibrary is True, the same field
        ''' SQLSubSystemLibrary uses, and the file-based field otherwise. The result therefore
        ''' depends on the flag's value at the moment of each call, including the order in which
        ''' properties are set while loading.
        ''' </summary>
        Public Property SubSystemDataPath() As String
            Get
                If UseSQLLibrary Then
                    Return mvarSQLSubSystemDataPath
                Else
                    Return mvrsubSystemDataPath
                End If
            End Get
            Set(ByVal value As String)
                If UseSQLLibrary Then
                    mvarSQLSubSystemDataPath = value
                Else
                    mvrsubSystemDataPath = value
                End If
            End Set
        End Property


        ''' <summary>
        ''' Switches between the SQL and file-based symbol fields on UseSQLLibrary in the same way
        ''' as SubSystemDataPath, so in SQL mode it and SQLSymbolLibrary share one field.
        ''' </summary>
        Public Property SymbolLibraryPath() As String
            Get
                If UseSQLLibrary Then
                    Return mvarSQLSymbolLibraryPath
                Else
                    Return mvrSymbolLibraryPath
                End If
            End Get
            Set(ByVal value As String)
                If UseSQLLibrary Then
                    mvarSQLSymbolLibraryPath = value
                Else
                    mvrSymbolLibraryPath = value
                End If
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

        Public Property UseSQLLibrary() As Boolean
            Get
                Return mvarUseSQLLibrary
            End Get
            Set(ByVal Value As Boolean)
                mvarUseSQLLibrary = Value
            End Set
        End Property

        Public Property SQLServerName() As String
            Get
                Return mvarSQLServerName
            End Get
            Set(ByVal Value As String)
                mvarSQLServerName = Value
            End Set
        End Property

        Public Property SQLUserName() As String
            Get
                Return mvarSQLUserName
            End Get
            Set(ByVal Value As String)
                mvarSQLUserName = Value
            End Set
        End Property

        Public Property SQLPassword() As String
            Get
                Return mvarSQLPwd
            End Get
            Set(ByVal Value As String)
                mvarSQLPwd = Value
            End Set
        End Property

        Public Property UseFirstTime() As Boolean
            Get
                Return mvarUseFirstTime
            End Get
            Set(ByVal Value As Boolean)
                mvarUseFirstTime = Value
            End Set
        End Property
        Public Property SQLSymbolLibrary() As String
            Get
                Return mvarSQLSymbolLibraryPath
            End Get
            Set(ByVal Value As String)
                mvarSQLSymbolLibraryPath = Value
            End Set
        End Property

        Public Property SQLSubSystemLibrary() As String
            Get
                Return mvarSQLSubSystemDataPath
            End Get
            Set(ByVal Value As String)
                mvarSQLSubSystemDataPath = Value
            End Set
        End Property

        Public Property SQLEnableLibraryModification() As Boolean
            Get
                Return mvarSQLEnableLibModification
            End Get
            Set(ByVal Value As Boolean)
                mvarSQLEnableLibModification = Value
            End Set
        End Property

        Public Property SQLUserConfigurable() As Boolean
            Get
                Return mvarSQLUserConfigurable
            End Get
            Set(ByVal Value As Boolean)
                mvarSQLUserConfigurable = Value
            End Set
        End Property

        Public Property SQLComponentData() As String
            Get
                Return mvarComponentData
            End Get
            Set(ByVal Value As String)
                mvarComponentData = Value
            End Set
        End Property

        Public Property SQLGeometryData() As String
            Get
                Return mvarGeometryData
            End Get
            Set(ByVal Value As String)
                mvarGeometryData = Value
            End Set
        End Property

        Public Property SQLHyDrawData() As String
            Get
                Return mvarHyDrawData
            End Get
            Set(ByVal Value As String)
                mvarHyDrawData = Value
            End Set
        End Property
#End Region


    End Class
    ''' <summary>
    ''' Scales a size by the form's horizontal DPI over the 96 DPI base: at 144 DPI the factor is
    ''' 1.5, so 100 becomes 150. With no form the value comes back unchanged. If an exception occurs
    ''' the result is never assigned, and a VB function then returns 0.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As Form) As Double
        Try

            If CurrentForm IsNot Nothing Then
                Dim gr As Drawing.Graphics = CurrentForm.CreateGraphics()
                Dim Factor As Double = gr.DpiX / 96
                ChangeDimValueAccordingToDPI = CDbl(Value * Factor)
                gr.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Scales the form's control images first, ignoring any failure. Then, only on a single-monitor
    ''' system, the form is centred on the primary screen if it sits partly or fully outside the
    ''' screen horizontally. The vertical position is not checked.
    ''' </summary>
    Public Shared Sub GetFormLocationAsPerScreen(ByVal OForm As Form)
        Try
            CUtility.SetImageScaling(OForm)
        Catch ex As Exception

        End Try
        Dim Fpos As Point = OForm.Location
        If Screen.AllScreens.Length = 1 Then
            If Fpos.X > Screen.PrimaryScreen.Bounds.Width Or Fpos.X < 0 Or Fpos.X + OForm.Width > Screen.PrimaryScreen.Bounds.Width Then
                ' The division yields a Double that is rounded when stored in an Integer. For a
                ' 1920x1080 screen and an 800x600 form placed at X 1500, which overflows since
                ' 1500 + 800 > 1920, the form moves to left 560 and top 240.
                Dim centerWidth As Integer = Screen.PrimaryScreen.Bounds.Width / 2 - OForm.Width / 2
                Dim centerheight As Integer = Screen.PrimaryScreen.Bounds.Height / 2 - OForm.Height / 2
                ' Manual start position makes the form use the Left and Top set here rather than
                ' its designer placement.
                OForm.StartPosition = FormStartPosition.Manual
                OForm.Left = centerWidth
                OForm.Top = centerheight
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the form to HighDpiHelper and ignores any exception. No result is ever assigned, so
    ''' the Double it returns is always 0.
    ''' </summary>
    Public Shared Function SetImageScaling(ByVal CurrentForm As Form) As Double
        Try

            HighDpiHelper.AdjustControlImagesDpiScale(CurrentForm)
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same as the form overload but for a single control collection, so callers can rescale
    ''' controls added after the form was shown.
    ''' </summary>
    Public Shared Function SetImageScaling(ByVal ControlCol As Control.ControlCollection) As Double
        Try


            HighDpiHelper.AdjustControlImagesDpiScale(ControlCol)

        Catch ex As Exception

        End Try
    End Function

End Class
