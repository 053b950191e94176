Imports System.Reflection
Imports Xunit

Public Class LauncherTests
    ' The launcher's forms are Friend classes of EvleNo.exe, made here as My.Application makes them.
    Private Shared Function Shown(typeName As String) As Form
        Dim form = DirectCast(Activator.CreateInstance(Assembly.Load("EvleNo").GetType(typeName, True), True), Form)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub Menu_ShowsItsSetupTilesOverTheInstallationImage()
        Dim menu = Shown("EvleNo.Form1")
        Assert.NotNull(menu.BackgroundImage)
        Dim texts = menu.Controls.Cast(Of Control)().Where(Function(c) c.Visible).Select(Function(c) c.Text).ToList()
        Assert.Contains("Install MDTools 985", texts)
        Assert.Contains("Install Library Manager", texts)
        Assert.Contains("Install VEST Desktop App", texts)
        menu.Close()
    End Sub

    <Fact>
    Public Sub Splash_ClosesItselfWhenSolidWorksCannotBeStarted()
        Dim splash = Shown("EvleNo.SplashScreen1")
        Application.DoEvents()
        Assert.True(splash.IsDisposed)
    End Sub
End Class
