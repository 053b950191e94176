' Deserializes a fixed product catalogue with XmlSerializer and feeds it to ReadVESTProducts. The
' reader matches catalogue entries against product keys these tests write under the local-machine
' registry. Install writes a product's InstallProperties pointing at a per-instance temporary
' folder. xUnit builds a new instance for each test and calls Dispose afterwards, which deletes
' every Products subkey starting with "tst" and that folder, so installs from one test do not
' reach the next.
Imports System.IO
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports ProductXML
Imports Xunit

' The catalogue is read the way the update manager reads the service's answer; installed products
' are written into the registry's Installer\UserData\S-1-5-18\Products key (file-backed under Mono).
Public Class CatalogueTests
    Implements IDisposable

    Private Const ProductsKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UserData\S-1-5-18\Products"
    ''' <summary>
    ''' Catalogue RegistryPath values use this root-qualified form, while Install writes under
    ''' ProductsKey in Registry.LocalMachine. The assertions rely on the reader treating both as the
    ''' same keys.
    ''' </summary>
    Private Const RegPrefix As String = "Computer\HKEY_LOCAL_MACHINE\" & ProductsKey & "\"
    ''' <summary>
    ''' The "N" format gives 32 hex digits with no hyphens, so each test instance gets its own
    ''' folder.
    ''' </summary>
    Private ReadOnly installDir As String = Path.Combine(Path.GetTempPath(), "ProductXMLTests" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' The first product has three versions; only 712 has updates. Its first update has a comment
    ''' and its third has no release date. The second product has two versions, each with an empty
    ''' Updates element. Every RegistryPath ends in a "tst" subkey so Dispose can remove it.
    ''' </summary>
    Private Function Catalogue() As String
        Return "<ProductSetting><Products>" &
            "<Product ProductName=""MDTools"" FullName=""MDTools"" ProductID=""1"">" &
            "<ProductVersion Version=""712"" VersionName=""MDTools712"" fullName=""MDTools 7.1.2"" RegistryPath=""" & RegPrefix & "tst712"">" &
            "<Updates>" &
            "<Update UpdateName=""MDTools712 SP1"" UpdateID=""u1"" BuildNumber=""7.1.2.100"" UpdateInstallInfo=""SP1"" RegistryPath=""" & RegPrefix & "tst712\Patches\P1"" ReleaseDate=""2023-01-15T00:00:00"" Comments=""first"" />" &
            "<Update UpdateName=""MDTools712 SP2"" UpdateID=""u2"" BuildNumber=""7.1.2.200"" UpdateInstallInfo=""SP2"" RegistryPath=""" & RegPrefix & "tst712\Patches\P2"" ReleaseDate=""2023-06-15T00:00:00"" />" &
            "<Update UpdateName=""MDTools712 SP3"" UpdateID=""u3"" BuildNumber=""7.1.2.300"" UpdateInstallInfo=""SP3"" RegistryPath=""" & RegPrefix & "tst712\Patches\P3"" />" &
            "</Updates></ProductVersion>" &
            "<ProductVersion Version=""9.0"" VersionName=""MDTools9"" RegistryPath=""" & RegPrefix & "tst90""><Updates /></ProductVersion>" &
            "<ProductVersion Version=""801"" VersionName=""MDTools801"" RegistryPath=""" & RegPrefix & "tst801""><Updates /></ProductVersion>" &
            "</Product>" &
            "<Product ProductName=""HyDrawCAD"" FullName=""HyDrawCAD"" ProductID=""2"">" &
            "<ProductVersion Version=""2023"" VersionName=""HyDrawCAD2023"" RegistryPath=""" & RegPrefix & "tsthd23""><Updates /></ProductVersion>" &
            "<ProductVersion Version=""2024"" VersionName=""HyDrawCAD2024"" RegistryPath=""" & RegPrefix & "tsthd24""><Updates /></ProductVersion>" &
            "</Product>" &
            "</Products></ProductSetting>"
    End Function

    ''' <summary>
    ''' XmlSerializer throws InvalidOperationException when the text does not fit ProductSetting's
    ''' XML mapping, so a malformed catalogue fails the test here.
    ''' </summary>
    Private Shared Function Read(xml As String) As ProductSetting
        Using reader As New StringReader(xml)
            Return CType(New XmlSerializer(GetType(ProductSetting)).Deserialize(reader), ProductSetting)
        End Using
    End Function

    ''' <summary>
    ''' InstallLocation is written with a trailing backslash. The default language value is the one
    ''' that produces "english" in the update assertions below.
    ''' </summary>
    Private Sub Install(subKey As String, Optional language As String = "1033")
        Using key = Registry.LocalMachine.CreateSubKey(ProductsKey & "\" & subKey & "\InstallProperties")
            key.SetValue("InstallLocation", installDir & "\")
            key.SetValue("Language", language)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Opened writable so subtrees can be deleted. The result is Nothing when no test has
        ' created the key yet.
        Using products = Registry.LocalMachine.OpenSubKey(ProductsKey, True)
            If products IsNot Nothing Then
                ' Only test-named subkeys are removed; other products under the same key stay
                ' untouched.
                For Each name In products.GetSubKeyNames().Where(Function(n) n.StartsWith("tst"))
                    products.DeleteSubKeyTree(name)
                Next
            End If
        End Using
        If Directory.Exists(installDir) Then Directory.Delete(installDir, True)
    End Sub

    <Fact>
    Public Sub CatalogueReadsProductsVersionsAndUpdatesInDocumentOrder()
        Dim setting = Read(Catalogue())

        ' Products, versions and updates come back in document order, which the sequence
        ' comparisons depend on.
        Assert.Equal({"MDTools", "HyDrawCAD"}, setting.Products.Product.Select(Function(p) p.ProductName))
        Dim mdTools = setting.Products.Product(0)
        Assert.Equal({"712", "9.0", "801"}, mdTools.ProductVersion.Select(Function(v) v.Version))
        Dim updates = mdTools.ProductVersion(0).Updates.Update
        ' The BuildNumber attribute maps to the Buildnumber property and Comments maps to Comment.
        Assert.Equal({"7.1.2.100", "7.1.2.200", "7.1.2.300"}, updates.Select(Function(u) u.Buildnumber))
        Assert.Equal("first", updates(0).Comment)
        Assert.Equal(New Date(2023, 6, 15), updates(1).ReleaseDate)
        ' An update without a ReleaseDate attribute keeps the default Date.MinValue.
        Assert.Equal(Date.MinValue, updates(2).ReleaseDate)
        ' An empty Updates element deserializes to a Nothing list, not an empty one.
        Assert.Null(mdTools.ProductVersion(1).Updates.Update)
    End Sub

    <Fact>
    Public Sub InstalledProductsVersionsAndAppliedUpdatesAreFoundInTheRegistry()
        ' Installs version 712 with patches P1 and P3 but not P2, plus version 9.0 and the second
        ' product's 2024. Versions 801 and 2023 stay uninstalled.
        Install("tst712")
        Registry.LocalMachine.CreateSubKey(ProductsKey & "\tst712\Patches\P1").Close()
        Registry.LocalMachine.CreateSubKey(ProductsKey & "\tst712\Patches\P3").Close()
        Install("tst90")
        Install("tsthd24")
        Directory.CreateDirectory(Path.Combine(installDir, "HyDraw Bin"))
        ' The empty DLL and its config sit in "HyDraw Bin" under the install folder. Only the
        ' config's HyDrawBuildVersion value is read back.
        File.WriteAllText(Path.Combine(installDir, "HyDraw Bin", "HyDrawCAD DataInterface.dll"), "")
        File.WriteAllText(Path.Combine(installDir, "HyDraw Bin", "HyDrawCAD DataInterface.dll.config"),
            "<configuration><appSettings><add key=""HyDrawBuildVersion"" value=""24.0.1.7"" /></appSettings></configuration>")

        Dim reader As New ReadVESTProducts.ReadVESTProducts(Read(Catalogue()))

        ' Version 712 is listed under a product entry of its own, ahead of the rest, so two
        ' catalogue products give three names.
        Assert.Equal({"MDTools700", "MDTools", "HyDrawCAD"}, reader.GetVESTProducts())
        Dim versions = reader.GetVESTProductVersions()
        Assert.Equal({"MDTools700", "MDTools", "HyDrawCAD"}, versions.Keys)
        Assert.Equal({"712"}, versions("MDTools700"))
        Assert.Equal({"9.0"}, versions("MDTools"))
        Assert.Equal({"2024"}, versions("HyDrawCAD"))
        Dim updates = reader.GetVESTProductUpdates()
        ' Only versions with applied patches or a build file get an entry, so 9.0 is absent.
        Assert.Equal({"MDTools712", "HyDrawCAD2024"}, updates.Keys)
        ' Only the P1 and P3 subkeys exist, so SP2 is skipped. Each entry pairs UpdateInstallInfo
        ' with the build number.
        Assert.Equal({"SP1|7.1.2.100", "SP3|7.1.2.300"}, updates("MDTools712").Select(Function(u) String.Join("|", u)))
        ' With no catalogue updates, the 2024 entry comes from the config file: the language name
        ' paired with HyDrawBuildVersion.
        Assert.Equal({"english|24.0.1.7"}, updates("HyDrawCAD2024").Select(Function(u) String.Join("|", u)))
    End Sub

    <Fact>
    Public Sub MissingCatalogueOrBuildFileFindsNothingWithoutFailing()
        ' A Nothing catalogue yields an empty result instead of an exception.
        Dim noCatalogue As New ReadVESTProducts.ReadVESTProducts(Nothing)
        Assert.Empty(noCatalogue.GetVESTProductUpdates())

        ' Installed with another language, but no config file is written to installDir, so no
        ' build details can be found there.
        Install("tsthd24", "1040")
        Dim reader As New ReadVESTProducts.ReadVESTProducts(Read(Catalogue()))
        Assert.Null(reader.GetProductDetails(installDir & "\"))
        Assert.Empty(reader.GetVESTProductUpdates())
    End Sub

    <Fact>
    Public Sub VersionWithoutAnUpdatesElementLeavesTheLaterProductsFound()
        Install("tst90")
        Install("tsthd24")

        ' Removes the Updates element from every version that had an empty one, leaving their
        ' Updates property unset. The products after 712 must still be found.
        Dim reader As New ReadVESTProducts.ReadVESTProducts(Read(Catalogue().Replace("<Updates /></ProductVersion>", "</ProductVersion>")))

        Assert.Equal({"MDTools", "HyDrawCAD"}, reader.GetVESTProducts())
    End Sub

End Class
