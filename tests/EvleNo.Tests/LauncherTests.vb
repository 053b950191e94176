' Loads the launcher's Friend form types from the EvleNo assembly by reflection, shows them and
' pumps messages so their load code runs before the checks. The menu test reads the visible tile
' texts and checks text contrast against the form's own painted background. The tile test runs
' once without a setup folder and once with an executable shell script named Setup.exe beside the
' entry assembly, then polls for the marker file the script writes. The splash test expects the
' splash to have disposed itself.
Imports System.IO
Imports System.Reflection
Imports Xunit

Public Class LauncherTests
    ' The launcher's forms are Friend classes of EvleNo.exe, made here as My.Application makes them.
    Private Shared Function Shown(typeName As String) As Form
        ' GetType with True throws if the type is missing, and CreateInstance with True allows a
        ' non-public constructor.
        Dim form = DirectCast(Activator.CreateInstance(Assembly.Load("EvleNo").GetType(typeName, True), True), Form)
        form.Show()
        ' DoEvents lets the form's Load and Shown handlers run before the caller inspects it.
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub Menu_ShowsItsSetupTilesAndLinksSeenOverTheInstallationImage()
        Dim menu = Shown("EvleNo.Form1")
        Assert.NotNull(menu.BackgroundImage)
        Dim texts = menu.Controls.Cast(Of Control)().Where(Function(c) c.Visible).Select(Function(c) c.Text).ToList()
        Assert.Contains("Install MDTools 985", texts)
        Assert.Contains("Install Library Manager", texts)
        Assert.Contains("Install VEST Desktop App", texts)
        ' Each item's text stands out from what is drawn behind it: its own back colour, or the form's background.
        Dim back As New Bitmap(menu.ClientSize.Width, menu.ClientSize.Height)
        Using g = Graphics.FromImage(back)
            ' OnPaintBackground is protected, so it is invoked by reflection to draw the
            ' background image into the bitmap, showing what each transparent label sits on.
            GetType(Control).GetMethod("OnPaintBackground", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(menu, {New PaintEventArgs(g, menu.ClientRectangle)})
        End Using
        For Each item In menu.Controls.OfType(Of Label)().Where(Function(l) l.Visible AndAlso l.Text <> "")
            Dim textColour = If(TypeOf item Is LinkLabel, DirectCast(item, LinkLabel).LinkColor, item.ForeColor)
            ' A fully opaque back colour (alpha 255) is the label's own background; otherwise the
            ' form's background is sampled at the label's centre, e.g. Left 10 and Width 100 give
            ' x = 60.
            Dim behind = If(item.BackColor.A = 255, item.BackColor, back.GetPixel(item.Left + item.Width \ 2, item.Top + item.Height \ 2))
            ' GetBrightness lies in 0..1, so white text (1.0) on a 0.5 background differs by 0.5
            ' and passes, while 0.4 or less fails with the item and both colours named.
            Assert.True(Math.Abs(textColour.GetBrightness() - behind.GetBrightness()) > 0.4, item.Text & ": " & textColour.ToString & " on " & behind.ToString)
        Next
        menu.Close()
    End Sub

    ''' <summary>A click on the desktop app's tile: nothing visible while its setup is missing, the setup started once it is there.</summary>
    <Fact>
    Public Sub TileClick_StartsTheSetupBesideTheLauncherWhenItIsThere()
        Dim menu = Shown("EvleNo.Form1")
        Dim tile = menu.Controls.Find("lblDesktopAppInstall", True)(0)
        ' OnClick is protected; invoking it raises Click without any mouse input.
        Dim click = Sub() GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tile, {EventArgs.Empty})
        ' The launcher's folder is My.Application.Info's: that of the started program (here the test runner's).
        Dim setupFolder = Path.Combine(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), "VEST-Desktop-App-Update-Manager")
        Dim started = Path.Combine(setupFolder, "started")
        ' Removing the folder first makes the first click see no setup.
        If Directory.Exists(setupFolder) Then Directory.Delete(setupFolder, True)
        Dim openForms = Application.OpenForms.Count

        click()
        Assert.True(menu.Visible)
        Assert.Equal(openForms, Application.OpenForms.Count)

        Directory.CreateDirectory(setupFolder)
        ' The script writes "started" beside itself, and chmod makes it executable so that it can
        ' run as a program on a Unix host.
        File.WriteAllText(Path.Combine(setupFolder, "Setup.exe"), "#!/bin/sh" & vbLf & "echo started > ""$(dirname ""$0"")/started""" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(setupFolder, "Setup.exe") & """").WaitForExit()
        click()
        Dim waited = Stopwatch.StartNew()
        ' The setup runs in its own process, so the marker is polled every 100 ms for up to 10
        ' seconds.
        While Not File.Exists(started) AndAlso waited.ElapsedMilliseconds < 10000
            Threading.Thread.Sleep(100)
        End While
        Assert.True(File.Exists(started))
        Assert.True(menu.Visible)
        menu.Close()
        Directory.Delete(setupFolder, True)
    End Sub

    <Fact>
    Public Sub Splash_ClosesItselfWhenSolidWorksCannotBeStarted()
        Dim splash = Shown("EvleNo.SplashScreen1")
        ' A second pass of the message loop gives the splash time to close itself; closing a
        ' modeless form disposes it.
        Application.DoEvents()
        Assert.True(splash.IsDisposed)
    End Sub
End Class
