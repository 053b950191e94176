' Sets up a scratch tree for each test and checks the settings migration between two release
' folders. The shared constructor points XDG_CONFIG_HOME and MONO_REGISTRY_PATH under Root, so the
' per-user folders and the Mono registry both live there. Each instance copies the utility's
' default files into the old and new folders, and Dispose deletes them and the registry tree.
' Answering runs a migration while a timer answers its modal dialogs and records their type names.
' The tests then compare that sequence and inspect the resulting files, XML and registry flag.
Imports System.IO
Imports System.Xml.Linq
Imports GalneBex
Imports HyDrawCAD2024_Utility
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The settings migration from the 2019 settings folder into the 2020 one, on the 023 utility's
''' default settings, with the per-user folder and the registry in a scratch folder.
''' </summary>
Public Class MigrationTests
    Implements IDisposable
    ''' <summary>
    ''' Root is shared by every test of the class and is unique to the run; each test's files live
    ''' under config/VEST inside it.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "galnebex-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The Location value under this key is the previous release's install path; InstallPath
    ''' returns it, or an empty string when it is not set.
    ''' </summary>
    Private Const Install As String = "HKEY_LOCAL_MACHINE\SOFTWARE\VEST\HyDraw\R2019\HyDraw-1001:409"
    ' With no flag under the first key, the run reads and then writes it under the second.
    Private Const Flag As String = "HKEY_LOCAL_MACHINE\Software\VEST\HyDraw\R2020\HyDraw-3001:410\HyDrawVariable"
    Private ReadOnly OldDir, NewDir As String
    ''' <summary>
    ''' xUnit makes a new instance for each test, so this list of dialog type names starts empty
    ''' every time.
    ''' </summary>
    Private ReadOnly Shown As New List(Of String)

    ''' <summary>
    ''' The shared constructor runs before the first instance, so both variables are set before any
    ''' settings path or registry access in these tests.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"))
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"))
    End Sub

    Public Sub New()
        ' The utility's LocalSettingsPath supplies the default files that both folders start from.
        Dim Defaults As String = New CUtility().LocalSettingsPath
        OldDir = Path.Combine(Root, "config", "VEST", "HyDraw CAD 2019")
        NewDir = Path.Combine(Root, "config", "VEST", "HyDraw CAD 2020")
        For Each sDir As String In {OldDir, NewDir}
            Directory.CreateDirectory(sDir)
            For Each sName As String In {"ListsSettings.xml", "ConnectionLineProperty.xml", "ProxySettings.dat"}
                ' File.Copy without overwrite throws if the file exists, so the folders must be
                ' empty; Dispose deleting config/VEST keeps that true for the next test.
                File.Copy(Path.Combine(Defaults, sName), Path.Combine(sDir, sName))
            Next
            ' The releases migrated from and to named the hose list HosesList (019 renames it on load).
            File.WriteAllText(Path.Combine(sDir, "ListsSettings.xml"), File.ReadAllText(Path.Combine(sDir, "ListsSettings.xml")).Replace("HoseAssemblyList", "HosesList"))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' DeleteSubKeyTree with False does not throw when the key is missing, as it is in a test
        ' that never wrote to the registry.
        Directory.Delete(Path.Combine(Root, "config", "VEST"), True)
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\VEST", False)
    End Sub

    ''' <summary>Runs the call and answers each dialog it opens: Yes where it asks, else OK or close.</summary>
    Private Sub Answering(ByVal run As Action)
        ' A Windows Forms timer ticks on the UI thread, so it fires while a modal dialog's message
        ' loop is running inside run.
        Using timer As New Timer With {.Interval = 150}
            AddHandler timer.Tick, Sub()
                                       Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault()
                                       ' A check every 150 ms that sees no form, or a modeless
                                       ' one, does nothing, so each modal dialog is handled once
                                       ' it is on top.
                                       If dialog Is Nothing OrElse Not dialog.Modal Then Return
                                       Shown.Add(dialog.GetType().Name)
                                       Dim buttons = AllControls(dialog).OfType(Of Button)().ToList()
                                       ' Mnemonic ampersands are removed, so "&Yes" matches; a
                                       ' dialog without Yes is closed, which cancels a modal
                                       ' dialog.
                                       Dim yes As Button = buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
                                       If yes IsNot Nothing Then yes.PerformClick() Else dialog.Close()
                                   End Sub
            timer.Start()
            run()
        End Using
    End Sub

    Private Shared Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        ' Recursion flattens the tree depth-first, parent before children, so buttons inside
        ' panels are found too.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Private Function Layer(ByVal sDir As String, ByVal Connection As String) As String
        ' First throws if no ConnectionType has that InternalName.
        Return XDocument.Load(Path.Combine(sDir, "ConnectionLineProperty.xml")).Descendants("ConnectionType").
            First(Function(c) c.Element("InternalName").Value = Connection).Element("Layer").Value
    End Function

    <Fact>
    Public Sub MigrateSettingsMergesThePreviousSettingsAndMarksTheMigration()
        ' Registry.SetValue creates the key path, which makes a previous install visible to the
        ' migration.
        Registry.SetValue(Install, "Location", "/opt/HyDraw 2019")
        File.WriteAllText(Path.Combine(OldDir, "ProxySettings.dat"), "1;proxy.local;8080")
        File.WriteAllText(Path.Combine(OldDir, "DocSettings.xml"), "<DocSettings />")
        File.WriteAllText(Path.Combine(NewDir, "DocSettings.xml"), "<DocSettings />")
        Dim Lines As XDocument = XDocument.Load(Path.Combine(OldDir, "ConnectionLineProperty.xml"))
        Lines.Descendants("Layer").First().Value = "OldPressure"
        Lines.Save(Path.Combine(OldDir, "ConnectionLineProperty.xml"))
        Dim Lists As XDocument = XDocument.Load(Path.Combine(OldDir, "ListsSettings.xml"))
        Dim Parts As XElement = Lists.Descendants("List").First(Function(l) l.@ListName = "PartsList")
        ' Copies the first Format, renames the copy and makes it the default, so the migration
        ' must carry over both formats and the default choice.
        Parts.Add(New XElement(Parts.Element("Format")))
        Parts.Elements("Format").Last().@Name = "Old format"
        Parts.@DefaultFormat = "Old format"
        Lists.Save(Path.Combine(OldDir, "ListsSettings.xml"))

        Dim oMigration As New ClsMigration
        Assert.Equal("/opt/HyDraw 2019", oMigration.InstallPath())
        Assert.True(oMigration.IsPreviousCADVersionAvailable())
        Answering(Sub() oMigration.MigrateSettings(True))

        ' Exactly these dialogs must appear, in this order.
        Assert.Equal({"FMigrateSetting", "MessageBoxForm", "FLogFile"}, Shown)
        Assert.Equal("1;proxy.local;8080", File.ReadAllText(Path.Combine(NewDir, "ProxySettings.dat")).Trim())
        Assert.Equal("OldPressure", Layer(NewDir, "Pressure"))
        Dim NewParts As XElement = XDocument.Load(Path.Combine(NewDir, "ListsSettings.xml")).Descendants("List").First(Function(l) l.@ListName = "PartsList")
        Assert.Equal("Old format", NewParts.@DefaultFormat)
        Assert.Equal(2, NewParts.Elements("Format").Count())
        ' The flag is written under the 2020 key as the string "True".
        Assert.Equal("True", Registry.GetValue(Flag, "IsMigrated", Nothing))
        Assert.False(Directory.Exists(Path.Combine(NewDir, "BackUp")))
        ' The writability probes leave both releases' DocSettings.xml as they were.
        Assert.Equal("<DocSettings />", File.ReadAllText(Path.Combine(OldDir, "DocSettings.xml")))
        Assert.Equal("<DocSettings />", File.ReadAllText(Path.Combine(NewDir, "DocSettings.xml")))
    End Sub

    <Fact>
    Public Sub WithoutAPreviousInstallNothingIsMigrated()
        Dim oMigration As New ClsMigration
        Assert.Equal(String.Empty, oMigration.InstallPath())
        Answering(Sub() oMigration.MigrateSettings(False))
        Assert.Equal({"MessageBoxForm"}, Shown)
        Assert.False(Directory.Exists(Path.Combine(NewDir, "BackUp")))
        Directory.Delete(OldDir, True)
        Assert.False(oMigration.IsPreviousCADVersionAvailable())
    End Sub

    <Fact>
    Public Sub AFailingFileRestoresTheCurrentSettingsFromTheBackUp()
        Registry.SetValue(Install, "Location", "/opt/HyDraw 2019")
        File.WriteAllText(Path.Combine(OldDir, "ProxySettings.dat"), "1;proxy.local;8080")
        ' The unclosed root element makes this file's XML malformed, which is expected to make the
        ' migration fail part-way.
        File.WriteAllText(Path.Combine(OldDir, "Settings.xml"), "<Settings>")
        Dim Before As String = File.ReadAllText(Path.Combine(NewDir, "ProxySettings.dat"))
        File.WriteAllText(Path.Combine(NewDir, "Settings.xml"), "<Settings />")

        Answering(Sub() Call New ClsMigration().MigrateSettings(False))

        Assert.Equal({"FMigrateSetting", "MessageBoxForm"}, Shown)
        ' The new ProxySettings.dat must match its pre-run contents, although the old one differs,
        ' so it is restored from the backup.
        Assert.Equal(Before, File.ReadAllText(Path.Combine(NewDir, "ProxySettings.dat")))
        Assert.Equal("<Settings />", File.ReadAllText(Path.Combine(NewDir, "Settings.xml")))
        ' A failed run writes no IsMigrated flag and leaves no BackUp folder.
        Assert.Null(Registry.GetValue(Flag, "IsMigrated", Nothing))
        Assert.False(Directory.Exists(Path.Combine(NewDir, "BackUp")))
    End Sub

End Class
