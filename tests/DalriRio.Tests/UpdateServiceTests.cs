using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using System.Xml.Serialization;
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
        [Fact]
        public void ClientGetsTheFolderCatalogueAndAnUpdatePathFromTheService()
        {
            var root = Path.Combine(Path.GetTempPath(), "DalriRioTests" + Guid.NewGuid().ToString("N"));
            var versionFolder = Directory.CreateDirectory(Path.Combine(root, "updates", "MDTools", "985")).FullName;
            File.WriteAllText(Path.Combine(versionFolder, "MDTools985 SP1.exe"), "setup");
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(root, "config"));
            var port = new TcpListener(IPAddress.Loopback, 0);
            port.Start();
            var address = "http://127.0.0.1:" + ((IPEndPoint)port.LocalEndpoint).Port + "/";
            port.Stop();
            var folder = Path.GetDirectoryName(typeof(UpdateServiceTests).Assembly.Location);
            var config = Path.Combine(root, "client.config");
            File.WriteAllText(config, Regex.Replace(File.ReadAllText(Path.Combine(folder, "DalriRio.config")), @"http://127\.0\.0\.1:\d+/", address));

            var service = UpdateManagerService.UpdateManagerServiceHost.Start(address + "UpdateManagerService.asmx", Path.Combine(root, "updates"));
            var client = AppDomain.CreateDomain("client", null, new AppDomainSetup { ApplicationBase = folder, ConfigurationFile = config });
            string catalogue, updatePath;
            try
            {
                client.DoCallBack(AskTheService);
                catalogue = (string)client.GetData("catalogue");
                updatePath = (string)client.GetData("updatePath");
            }
            finally
            {
                // The client's domain stays loaded: under Mono, unloading it waits for ever on its channel threads.
                service.Close();
            }

            // Read as MainWindow.getProductXML reads it; the update is downloaded from its path as GetUpdate does.
            var setting = (ProductXML.ProductSetting)new XmlSerializer(typeof(ProductXML.ProductSetting)).Deserialize(XDocument.Parse(catalogue).CreateReader());
            var version = setting.Products.Product.Single(p => p.ProductName == "MDTools").ProductVersion.Single();
            Assert.Equal("MDTools985", version.VersionName);
            var update = version.Updates.Update.Single();
            Assert.Equal("MDTools985 SP1", update.UpdateName);
            Assert.Equal(updatePath, update.Detail);
            Assert.Equal("setup", new WebClient().DownloadString(updatePath));
            Directory.Delete(root, true);
        }

        static void AskTheService()
        {
            var domain = AppDomain.CurrentDomain;
            domain.SetData("catalogue", Proxy.ProductXMLString());
            domain.SetData("updatePath", new WELRITOUpdateManagerServiceRefrenceSoapClient().GetUpdatepath(@"MDTools\985\MDTools985 SP1.exe"));
        }
    }
}
