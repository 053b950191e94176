using System;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using System.Xml.Serialization;
using Microsoft.Win32;
using DalriRio.WELRITOUpdateManagerServiceReference;
using Xunit;

namespace DalriRio.Tests
{
    // 029's service client (Proxy and the generated client, plain code of the WPF program) against the update-service
    // stand-in (stubs/UpdateManagerService) serving a folder of updates on a free port of 127.0.0.1. The client reads its
    // address from the program's config: it runs in an application domain whose config is 029's App.config, pointed
    // at that port.
    public class UpdateServiceTests
    {
        const string ProductsKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UserData\S-1-5-18\Products";

        [Fact]
        public void ClientGetsTheFolderCatalogueAndAnUpdatePathFromTheService()
        {
            var root = NewFolder();
            var versionFolder = Directory.CreateDirectory(Path.Combine(root, "updates", "MDTools", "985")).FullName;
            File.WriteAllText(Path.Combine(versionFolder, "MDTools985 SP1.exe"), "setup");
            var client = AskTheService(root);

            // Read as MainWindow.getProductXML reads it; the update is downloaded from its path as GetUpdate does.
            var version = Catalogue(client).Products.Product.Single(p => p.ProductName == "MDTools").ProductVersion.Single();
            Assert.Equal("MDTools985", version.VersionName);
            var update = version.Updates.Update.Single();
            Assert.Equal("MDTools985 SP1", update.UpdateName);
            Assert.Equal((string)client.GetData("updatePath"), update.Detail);
            // Saved under the last part of Detail (MainWindow.GetSavePath), installed from <UpdateName>.exe.
            new WebClient().DownloadFile(new Uri(update.Detail), Path.Combine(root, update.Detail.Split('/').Last()));
            Assert.Equal("setup", File.ReadAllText(Path.Combine(root, update.UpdateName + ".exe")));
            Directory.Delete(root, true);
        }

        /// <summary>The catalogue's registry paths and build numbers come from the folder's .properties files: 041 finds the product
        /// installed in the registry with its applied update, and a newer build of the update manager is offered (CheckForSelfUpdate).</summary>
        [Fact]
        public void CatalogueFieldsFindTheInstalledProductAndANewerBuildOfTheUpdateManager()
        {
            var root = NewFolder();
            var mdTools = Directory.CreateDirectory(Path.Combine(root, "updates", "MDTools", "985")).FullName;
            var registryPath = @"Computer\HKEY_LOCAL_MACHINE\" + ProductsKey + @"\tst985";
            File.WriteAllText(mdTools + ".properties", "RegistryPath=" + registryPath + "\n");
            File.WriteAllText(Path.Combine(mdTools, "MDTools985 SP1.exe"), "setup");
            File.WriteAllText(Path.Combine(mdTools, "MDTools985 SP1.exe.properties"), "BuildNumber=9.8.5.100\nUpdateInstallInfo=SP1\nRegistryPath=" + registryPath + @"\Patches\SP1");
            var manager = Directory.CreateDirectory(Path.Combine(root, "updates", "DalriRio", "1.0")).FullName;
            File.WriteAllText(Path.Combine(manager, "DalriRio 1.0 SP1.exe"), "setup");
            File.WriteAllText(Path.Combine(manager, "DalriRio 1.0 SP1.exe.properties"), "BuildNumber=1.0.0.5\n");
            Registry.LocalMachine.CreateSubKey(ProductsKey + @"\tst985\InstallProperties").Close();
            Registry.LocalMachine.CreateSubKey(ProductsKey + @"\tst985\Patches\SP1").Close();
            var client = AskTheService(root);
            var setting = Catalogue(client);

            try
            {
                var installed = new ReadVESTProducts.ReadVESTProducts(setting);
                Assert.Equal(new[] { "MDTools" }, installed.GetVESTProducts());
                Assert.Equal(new[] { "SP1", "9.8.5.100" }, installed.GetVESTProductUpdates()["MDTools985"].Single());
            }
            finally
            {
                Registry.LocalMachine.DeleteSubKeyTree(ProductsKey + @"\tst985");
            }
            // As CheckForSelfUpdate: the update manager's product (AppName) and configured Version, a build above the configured Build.
            Func<string, double> digits = b => double.Parse(Regex.Replace(b, "[^0-9]", ""));
            var version = setting.Products.Product.Single(p => p.ProductName.ToLowerInvariant() == "dalririo").ProductVersion.Single(v => v.Version == (string)client.GetData("Version"));
            Assert.True(digits(version.Updates.Update.Single().Buildnumber) > digits((string)client.GetData("Build")));
            Directory.Delete(root, true);
        }

        /// <summary>The install step's check of a download against its catalogue Size (MainWindow.CheckfileIsOk, repeated here: 029 is WPF):
        /// a small and a 3 MB update downloaded whole pass, each cut short is refused.</summary>
        [Fact]
        public void InstallCheckFindsEachDownloadWholeAndRefusesOneCutShort()
        {
            var root = NewFolder();
            var versionFolder = Directory.CreateDirectory(Path.Combine(root, "updates", "MDTools", "985")).FullName;
            File.WriteAllBytes(Path.Combine(versionFolder, "MDTools985 SP1.exe"), new byte[50000]);
            File.WriteAllBytes(Path.Combine(versionFolder, "MDTools985 SP2.exe"), new byte[3300000]);
            Func<string, long, bool> fileIsOk = (size, length) =>
            {
                double value = Convert.ToDouble(Regex.Replace(size, "[^0-9.]", ""), CultureInfo.GetCultureInfo("en-US"));
                bool kb = Regex.Replace(size, "[^A-Za-z]", "").ToLowerInvariant().Contains("kb");
                double download = kb ? Math.Round(length / 1024.0f, 2) : Math.Round(length / 1048576.0f, 2), within = kb ? 20 : 0.1;
                return download >= value - within && download <= value + within;
            };
            foreach (var update in Catalogue(AskTheService(root)).Products.Product.Single().ProductVersion.Single().Updates.Update)
            {
                var saved = Path.Combine(root, update.Detail.Split('/').Last());
                new WebClient().DownloadFile(new Uri(update.Detail), saved);
                Assert.True(fileIsOk(update.Size, new FileInfo(saved).Length), update.Size);
                Assert.False(fileIsOk(update.Size, new FileInfo(saved).Length / 2), update.Size);
            }
            Directory.Delete(root, true);
        }

        static string NewFolder()
        {
            var root = Path.Combine(Path.GetTempPath(), "DalriRioTests" + Guid.NewGuid().ToString("N"));
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(root, "config"));
            return root;
        }

        static ProductXML.ProductSetting Catalogue(AppDomain client)
        {
            return (ProductXML.ProductSetting)new XmlSerializer(typeof(ProductXML.ProductSetting)).Deserialize(XDocument.Parse((string)client.GetData("catalogue")).CreateReader());
        }

        /// <summary>Serves ROOT/updates on a free port and asks it from a domain configured by 029's App.config (pointed at that port).</summary>
        static AppDomain AskTheService(string root)
        {
            var port = new TcpListener(IPAddress.Loopback, 0);
            port.Start();
            var address = "http://127.0.0.1:" + ((IPEndPoint)port.LocalEndpoint).Port + "/";
            port.Stop();
            var folder = Path.GetDirectoryName(typeof(UpdateServiceTests).Assembly.Location);
            var config = Path.Combine(root, "client.config");
            File.WriteAllText(config, Regex.Replace(File.ReadAllText(Path.Combine(folder, "DalriRio.config")), @"http://127\.0\.0\.1:\d+/", address));

            var service = UpdateManagerService.UpdateManagerServiceHost.Start(address + "UpdateManagerService.asmx", Path.Combine(root, "updates"));
            var client = AppDomain.CreateDomain("client", null, new AppDomainSetup { ApplicationBase = folder, ConfigurationFile = config });
            try
            {
                client.DoCallBack(AskTheService);
            }
            finally
            {
                // The client's domain stays loaded: under Mono, unloading it waits for ever on its channel threads.
                service.Close();
            }
            return client;
        }

        static void AskTheService()
        {
            var domain = AppDomain.CurrentDomain;
            domain.SetData("catalogue", Proxy.ProductXMLString());
            domain.SetData("updatePath", new WELRITOUpdateManagerServiceRefrenceSoapClient().GetUpdatepath(@"MDTools\985\MDTools985 SP1.exe"));
            domain.SetData("Version", ConfigurationManager.AppSettings["Version"]);
            domain.SetData("Build", ConfigurationManager.AppSettings["Build"]);
        }
    }
}
