' Tests CUtility persistence. Values set on one instance are read by a new instance, proxy
' settings round-trip through SaveConnectionSettings and ReadProxySettings, and GetNewItemID
' counts IDs on.
Imports System.IO
Imports HyDrawLibraryManager_Utility
Imports Xunit

''' <summary>The Library Manager's paths, configuration and proxy settings, kept in its settings folder.</summary>
Public Class LibraryManagerUtilityTests

    <Fact>
    Public Sub LibraryPathsAreKeptInTheConfigFile()
        Dim util As New CUtility
        util.SymbolLibraryPath = "/data/symbols"
        util.SubSystemDataPath = "/data/subsystems"
        ' A fresh instance shows the paths went to the settings file rather than staying in
        ' memory.
        Dim reread As New CUtility
        Assert.Equal("/data/symbols", reread.SymbolLibraryPath)
        Assert.Equal("/data/subsystems", reread.SubSystemDataPath)
        Assert.True(File.Exists(reread.LocalSettingsPath & "/Settings.xml"))
        Assert.NotNull(CUtility.ReadApplicationSetting())
    End Sub

    <Fact>
    Public Sub ProxySettingsAreSavedAndReadBack()
        Dim util As New CUtility
        util.SaveConnectionSettings(True, True, "proxy.local", "3128", "user", "secret")
        Dim host As String = "", port As String = "", userName As String = "", password As String = ""
        Dim isProxy, isAuth As Boolean
        Assert.True(util.ReadProxySettings(host, port, userName, password, isProxy, isAuth))
        Assert.Equal({"proxy.local", "3128", "user", "secret"}, {host, port, userName, password})
        Assert.True(isProxy And isAuth)
    End Sub

    <Fact>
    Public Sub APasswordHoldingTheSeparatorsIsReadBackWhole()
        Dim util As New CUtility
        ' A password holding ';' and '*' must not be split when read back.
        util.SaveConnectionSettings(True, True, "proxy.local", "3128", "user", "p;a*ss")
        Dim host As String = "", port As String = "", userName As String = "", password As String = ""
        Assert.True(util.ReadProxySettings(host, port, userName, password, False, False))
        Assert.Equal({"user", "p;a*ss"}, {userName, password})
    End Sub

    ''' <summary>
    ''' The cases cover an empty ID starting at "1", a plain number incremented, and trailing digits
    ''' incremented with their width kept: "AB009" becomes "AB010".
    ''' </summary>
    <Theory>
    <InlineData("", "1")>
    <InlineData("7", "8")>
    <InlineData("AB12", "AB13")>
    <InlineData("AB009", "AB010")>
    Public Sub ItemIDsCountOn(current As String, expected As String)
        Assert.Equal(expected, CUtility.GetNewItemID(current))
    End Sub
End Class
