' Drives the proxy settings form the way a user would. Each test shows a form, fills controls
' found by name, clicks save and reads the values back through FetchProxysettings or a second
' form. xUnit builds a new instance for each test, so the constructor and Dispose bracket every
' test. That sends the settings file the form writes into a scratch folder, which is removed
' afterwards.
Imports System.IO
Imports MDToolsProxySettings
Imports Xunit

Public Class ProxyFormTests
    Implements IDisposable

    Private ReadOnly configHome As String = Path.Combine(Path.GetTempPath(), "ProxyFormTests_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Kept so Dispose can restore the variable; it is Nothing when the variable was unset, and
    ''' setting Nothing removes it again.
    ''' </summary>
    Private ReadOnly savedConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        ' The per-user settings folder (%AppData%, XDG_CONFIG_HOME under Mono) goes to a scratch folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", configHome)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", savedConfigHome)
        If Directory.Exists(configHome) Then Directory.Delete(configHome, True)
    End Sub

    ''' <summary>
    ''' Pumps the message loop once after Show, so the form's start-up handling has run before the
    ''' test reads or sets its controls.
    ''' </summary>
    Private Shared Function Shown() As ProxyForm
        Dim form As New ProxyForm()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Searches nested containers too; Single throws when the name is missing or repeated, and
    ''' DirectCast throws when the control has another type.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(form As ProxyForm, name As String) As T
        Return DirectCast(form.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub SavedSettings_AreFetchedBack()
        Dim form = Shown()
        Find(Of RadioButton)(form, "RadProxy").Checked = True
        Find(Of TextBox)(form, "TxtHost").Text = "proxy.local"
        Find(Of TextBox)(form, "TxtPort").Text = "8080"
        Find(Of CheckBox)(form, "ChkAuth").Checked = True
        Find(Of TextBox)(form, "TxtUserName").Text = "user"
        Find(Of TextBox)(form, "TxtPwd").Text = "s3cret"
        Find(Of Button)(form, "SaveBtn").PerformClick()

        Dim host As String = "", port As String = "", user As String = "", pwd As String = ""
        Dim isProxy, isAuth As Boolean
        ' A second, never-shown form reads the file just written, so the values come from the
        ' saved file and not from the first form's fields.
        Assert.True(New ProxyForm().FetchProxysettings(host, port, user, pwd, isProxy, isAuth))
        Assert.Equal({"proxy.local", "8080", "user", "s3cret"}, {host, port, user, pwd})
        Assert.True(isProxy And isAuth)

        Dim reopened = Shown()
        Assert.Equal("proxy.local", Find(Of TextBox)(reopened, "TxtHost").Text)
        Assert.True(Find(Of RadioButton)(reopened, "RadProxy").Checked)
        reopened.Close()
    End Sub

    <Fact>
    Public Sub APasswordHoldingTheSeparators_IsFetchedBackWhole()
        Dim form = Shown()
        Find(Of CheckBox)(form, "ChkAuth").Checked = True
        Find(Of TextBox)(form, "TxtUserName").Text = "user"
        Find(Of TextBox)(form, "TxtPwd").Text = "p;a*ss"
        Find(Of Button)(form, "SaveBtn").PerformClick()

        Dim host As String = "", port As String = "", user As String = "", pwd As String = ""
        ' The two flags are passed as literals and not checked; only the user and the password
        ' matter here.
        Assert.True(New ProxyForm().FetchProxysettings(host, port, user, pwd, False, False))
        Assert.Equal({"user", "p;a*ss"}, {user, pwd})
    End Sub

    <Fact>
    Public Sub NewEmptySettingsFile_IsNotFetched_AndTheFormShowsADirectConnection()
        Dim form = Shown()
        ' Showing the form creates the settings file, yet fetching from that fresh file returns
        ' False and the form starts on a direct connection.
        Assert.True(File.Exists(form.path))
        Dim host As String = "", port As String = "", user As String = "", pwd As String = ""
        Assert.False(form.FetchProxysettings(host, port, user, pwd, False, False))
        Assert.True(Find(Of RadioButton)(form, "RadDirectConn").Checked)
        Assert.False(Find(Of TextBox)(form, "TxtHost").Enabled)
        form.Close()
    End Sub

    <Fact>
    Public Sub SettingsThatCannotBeWritten_KeepTheFormOpen()
        Dim form = Shown()
        ' A folder stands where the settings file would go, so the save fails.
        form.path = configHome
        ' While the click runs, the timer closes every open form other than the one under test
        ' every 300 ms. A message box raised by the failed save is therefore dismissed, and
        ' PerformClick can return.
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList().ForEach(Sub(f) f.Close())
            timer.Start()
            Find(Of Button)(form, "SaveBtn").PerformClick()
        End Using
        Assert.True(form.Visible)
        form.Close()
    End Sub
End Class
