Imports System.IO
Imports System.Xml
Imports VESTImportExportSettings985
Imports Xunit

Public Class ImportExportTests

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Exports the common application settings of MDTools 980 (read from the per-user folder, as
    ''' the common one does not exist for it), then imports that file into MDTools 985's existing
    ''' settings: values are merged in, and the exported file carries no password.
    ''' </summary>
    <Fact>
    Public Sub ExportThenImportMergesCommonApplicationSettings()
        Dim configHome As String = Path.Combine(Path.GetTempPath(), "vest028-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", configHome)
        Dim appData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Assert.StartsWith(configHome, appData)
        Dim source As String = Path.Combine(appData, "VEST", "MDTools 980")
        Dim target As String = Path.Combine(appData, "VEST", "MDTools 985")
        Directory.CreateDirectory(source)
        Directory.CreateDirectory(target)
        File.WriteAllText(Path.Combine(source, "Settings.xml"), "<UtilityParam><LengthUnit>INCH</LengthUnit><Precision>3</Precision></UtilityParam>")
        File.WriteAllText(Path.Combine(source, "MDToolsSqlDBSettings.xml"), "<VESTMDToolsSqlSetting><DataSource>srv980</DataSource><Password>secret</Password></VESTMDToolsSqlSetting>")
        File.WriteAllText(Path.Combine(target, "Settings.xml"), "<UtilityParam><LengthUnit>MM</LengthUnit><Precision>2</Precision></UtilityParam>")
        File.WriteAllText(Path.Combine(target, "MDToolsSqlDBSettings.xml"), "<VESTMDToolsSqlSetting><DataSource>old</DataSource><Password>kept</Password></VESTMDToolsSqlSetting>")
        Dim exported As String = Path.Combine(configHome, "exported.xml")
        ' The code prefers the machine-wide folder when it exists; another part's run may have made it.
        Dim common As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "VEST", "MDTools 985")
        Dim commonAside As String = common & ".aside-" & Guid.NewGuid().ToString("N")
        If Directory.Exists(common) Then Directory.Move(common, commonAside)
        Try
            Using form As New FrmSelectImportExport
                form.fillComboBoxVersion()
                Dim versions As ComboBox = Find(Of ComboBox)(form, "CmbSelectVer")
                versions.Items.Add("MDTools 980")
                versions.SelectedItem = "MDTools 980"
                form.ExportSettings(True, False, False, False, exported, 980)

                Dim exportedDoc As New XmlDocument
                exportedDoc.Load(exported)
                Assert.Equal("INCH", exportedDoc.SelectSingleNode("/MDToolsSettings/UtilityParam/LengthUnit").InnerText)
                Assert.Equal("srv980", exportedDoc.SelectSingleNode("/MDToolsSettings/VESTMDToolsSqlSetting/DataSource").InnerText)
                Assert.Equal("", exportedDoc.SelectSingleNode("/MDToolsSettings/VESTMDToolsSqlSetting/Password").InnerText)

                Find(Of TextBox)(form, "TbxFilePath").Text = exported
                form.ImportSettings(True, False, False, False)
            End Using
            Dim settings As New XmlDocument
            settings.Load(Path.Combine(target, "Settings.xml"))
            Assert.Equal("INCH", settings.SelectSingleNode("/UtilityParam/LengthUnit").InnerText)
            Assert.Equal("3", settings.SelectSingleNode("/UtilityParam/Precision").InnerText)
            Dim sql As New XmlDocument
            sql.Load(Path.Combine(target, "MDToolsSqlDBSettings.xml"))
            Assert.Equal("srv980", sql.SelectSingleNode("/VESTMDToolsSqlSetting/DataSource").InnerText)
            Assert.Equal("kept", sql.SelectSingleNode("/VESTMDToolsSqlSetting/Password").InnerText)
        Finally
            Directory.Delete(configHome, True)
            If Directory.Exists(commonAside) Then Directory.Move(commonAside, common)
        End Try
    End Sub
End Class
