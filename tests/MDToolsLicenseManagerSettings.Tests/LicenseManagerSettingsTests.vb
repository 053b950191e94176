' Checks that a licence server name and port set through Common read back, with the name trimmed
' of its spaces, and that the name is written as a ServerName element into the shared settings
' file. The file is then put back as it was, or deleted if it did not exist.
Imports System.IO
Imports MDToolsLicenseManagerSettings
Imports VESTReadCavityData985.Extensions.classes
Imports Xunit

Public Class LicenseManagerSettingsTests

    <Fact>
    Public Sub LicenceServerSettingsAreKeptInTheMDToolsSettingsFile()
        Dim original As String = If(File.Exists(LayoutVariables.SettingsFile), File.ReadAllText(LayoutVariables.SettingsFile), Nothing)
        Try
            Common.ServerID = " licserver "
            Common.PortNumber = "27000"
            Assert.Equal("licserver", Common.ServerID)
            Assert.Equal("27000", Common.PortNumber)
            Assert.Contains("<ServerName>licserver</ServerName>", File.ReadAllText(LayoutVariables.SettingsFile))
        Finally
            If original Is Nothing Then File.Delete(LayoutVariables.SettingsFile) Else File.WriteAllText(LayoutVariables.SettingsFile, original)
        End Try
    End Sub

End Class
