using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Management;
using System.Net;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using System.Xml.Linq;
using Microsoft.Win32;
using Toolkit = Microsoft.Toolkit.Uwp.Notifications;
using LanleRix;
using System.Xml.Serialization;
using System.Collections;
using System.Management.Instrumentation;
namespace DalriRio
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        #region public variables
        /// <summary>
        /// To find the update directory
        /// </summary>
        public string topath = string.Empty;
        /// <summary>
        /// Datastructure product setting XML
        /// </summary>
        public ProductXML.ProductSetting ProductSetting = null;
        /// <summary>
        /// Whether installed updates are checked by Hydraw build number
        /// </summary>
        public bool checkfromhydrawList;
        /// <summary>
        /// To store ProductVersions which are installed
        /// </summary>
        public Dictionary<string, List<string>> installedupdateforproduct = new Dictionary<string, List<string>>();
        /// <summary>
        /// To store Product Version builds for Hydraw
        /// </summary>
        public Dictionary<string, double> installedupdateforHydrawproduct = new Dictionary<string, double>();
        /// <summary>
        /// Store state of update state
        /// </summary>
        public Dictionary<string, string> updatestate = new Dictionary<string, string>();
        /// <summary>
        /// Stores the UpdateName against its updateID
        /// </summary>
        public Dictionary<string, string> UpdateName = new Dictionary<string, string>();
        /// <summary>
        /// Stores the detail path against its updateID
        /// </summary>
        public Dictionary<string, string> updatepath = new Dictionary<string, string>();
        /// <summary>
        /// Stores the update size  against its updateID
        /// </summary>
        public Dictionary<string, string> updateSize = new Dictionary<string, string>();
        /// <summary>
        /// Stores the update heading  against its updateID
        /// </summary>
        public Dictionary<string, string> updateheading = new Dictionary<string, string>();
        /// <summary>
        /// Stores the Products against its updateID
        /// </summary>
        public Dictionary<string, string> updateidforproduct = new Dictionary<string, string>();
        /// <summary>
        /// Dictionary Full Name
        /// </summary>
        public Dictionary<string, string> dictName = new Dictionary<string, string>();
        /// <summary>
        /// Queue which have update will be added
        /// </summary>
        public Queue<string> updateQueue = new Queue<string>();
        /// <summary>
        /// Queue which have install will be added
        /// </summary>
        public Queue<string> InstallQueue = new Queue<string>();
        /// <summary>
        /// To make sure Windows was shut down
        /// </summary>
        public bool wasShoutdown = false;
        #endregion
        #region private variables
        /// <summary>
        /// To store the update with the product Version
        /// </summary>
        private Dictionary<string, string> updateidwithproductversionforinstall = new Dictionary<string, string>();
        /// <summary>
        /// Update ID with Build number
        /// </summary>
        private Dictionary<string, string > buildnumberforhydraw = new Dictionary<string, string>();
        /// <summary>
        /// To Store SP/Hotfix for other Products
        /// </summary>
        private Dictionary<string, string> SPorHotfixForOther = new Dictionary<string, string>();
        /// <summary>
        /// Stores the WELRITO Products
        /// </summary>
        private List<string> products = new List<string>();
        /// <summary>
        /// Created to reference the download progress bar
        /// </summary>
        private System.Windows.Controls.ProgressBar mainpb = null;
        /// <summary>
        /// Created to reference the install progress bar
        /// </summary>
        private System.Windows.Controls.ProgressBar installpb = null;
        /// <summary>
        /// Created to reference the check progress bar
        /// </summary>
        private System.Windows.Controls.ProgressBar chcekprogrssbar = null;
        /// <summary>
        /// Created to run install as background worker
        /// </summary>
        private BackgroundWorker Installworker = null;
        /// <summary>
        /// To check whether the product is clicked
        /// </summary>
        private string whichproductclicked = string.Empty;
        /// <summary>
        /// To check whether the product is clicked
        /// </summary>
        private string whichUpdateclickedForInstall = string.Empty;
        /// <summary>
        /// To make sure install progress is stopped
        /// </summary>
        private Process oProcess = null;
        /// <summary>
        /// To use methods in utility class
        /// </summary>
        private utility outility = null;
        /// <summary>
        /// Application Name
        /// </summary>
        private string AppName = "DalriRio";
        /// <summary>
        /// To Show ProductForm
        /// </summary>
        private bool show = true;
        /// <summary>
        /// To Show Blank Window
        /// </summary>
        private bool showblankwindow = false;
        /// <summary>
        /// List of the update installed via UpdateManager
        /// </summary>
        private List<string> installviaus = new List<string>();
        /// <summary>
        /// Stores the UpdateID of the Product to be downloaded while installing
        /// </summary>
        private string DownloadInUpdateID = string.Empty;
        #endregion
        /// <summary>
        /// Loads MainWindow
        /// </summary>
        /// <param name="oshow"></param>
        public MainWindow(bool oshow,bool setonlycursor=false,bool oshowblankwindow=false)
        {
            // When setonlycursor is set, the wait cursor is forced before any UI is built, so the
            // whole synchronous check that follows shows as busy. The override stays in place
            // until a mouse handler such as Butreadme_MouseLeave or btnSetting_MouseLeave sets
            // another cursor.
            if (setonlycursor)
            {
                Mouse.OverrideCursor = Cursors.Wait;
            }
            // Both flags are stored before InitializeComponent and InitializeWindow run, because
            // InitializeWindow reads them to decide whether to show the window and whether to skip
            // the update check entirely.
            showblankwindow = oshowblankwindow;
            show = oshow; 
            InitializeComponent();
            // InitializeWindow runs the whole catalog fetch and update check on the UI thread. The
            // window stays responsive and the progress stays visible only because DoEvents pumps
            // the dispatcher between the steps.
            InitializeWindow();
        }
        /// <summary>
        /// Initialize window
        /// </summary>
        private void InitializeWindow()
        {
            // With show false the window is not shown here, yet every step below still runs. The
            // catalog fetch, the startup registration and the self-update check happen for a
            // hidden window as well.
            if (show)
            {
                Show();
            }
            // Blank-window mode only restores the position that Window_Closing saved and returns
            // before any catalog or product work, so the update panel is left empty.
            if(showblankwindow)
            {
                WindowStartupLocation = WindowStartupLocation.Manual;
                Left = Properties.Settings.Default.WindowPosition.X;
                Top = Properties.Settings.Default.WindowPosition.Y;
                return;
            }
            //Set Progress bar
            SetCheckProgresbar();
            //Set App as Start app
            SetStartup();
            // The progress bar is moved to 10, 20 and 30 before the catalog is even fetched. These
            // steps only animate the bar and do not track real work.
            DoEvents(10, chcekprogrssbar);
            //get Product XML
            DoEvents(20, chcekprogrssbar);
            DoEvents(30, chcekprogrssbar);
            // The catalog is fetched only while ProductSetting is null. A Retry or the reload
            // after Settings reuses a catalog that was loaded once, and refetches only after a
            // failed fetch.
            if (ProductSetting is null)
            {
                getProductXML();
            }
            // getProductXML swallows every error and leaves ProductSetting null, so a null here is
            // shown as a connection problem. The Retry button reruns InitializeWindow from the
            // top.
            if (ProductSetting is null)
            {
                spupdates.Children.Clear();
                TextBlock tb = new TextBlock() { FontSize = 24, Text = "Unable to connect the server.", HorizontalAlignment = HorizontalAlignment.Center, Margin = new Thickness(0, 300, 0, 0) };
                TextBlock tb1 = new TextBlock() { FontSize = 24, Text = "Please check the internet connection.", HorizontalAlignment = HorizontalAlignment.Center, Margin = new Thickness(0, 10, 0, 0) };

                TextBlock txt = new TextBlock() { Text = "Retry", FontSize = 15, VerticalAlignment = VerticalAlignment.Center, HorizontalAlignment = HorizontalAlignment.Right, Foreground = new SolidColorBrush(Colors.White) };
                Button Btnretry = new Button() { Content = txt, BorderThickness = new Thickness(0), Background = new SolidColorBrush(Color.FromRgb(106, 197, 78)), Width = 140, Height = 32, HorizontalAlignment = HorizontalAlignment.Center, Margin = new Thickness(0, 10, 0, 0) };
                Btnretry.Click += Btnretry_Click;
                spupdates.Children.Add(tb);
                spupdates.Children.Add(tb1);
                spupdates.Children.Add(Btnretry);
                if (show)
                {
                    // Invoking an empty delegate at Background priority makes the dispatcher first
                    // process queued work of higher priority, such as layout and rendering, so the
                    // message is drawn before this method returns.
                    Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, new Action(delegate { }));
                }
            }
            else
            {
                // A new utility is created, LastUpdateCheck is stamped with the current time and
                // SaveConfigFile writes it. Unless the self-update branch replaces it, the same
                // instance is later passed to GetToPath and read for ShowInstalledSoftware.
                outility = new utility();
                outility.LastUpdateCheck = DateTime.Now;
                outility.SaveConfigFile("");
                //Check WELRITO Product instatlled in the systen
                DoEvents(60, chcekprogrssbar);

                //To see what all are installed
                SetInstalledSoft();

                DoEvents(70, chcekprogrssbar);

                //Get tht patch where update will be saved
                GetToPath(outility);
                DoEvents(80, chcekprogrssbar);
                //Set the dictionary for displaying name in the window
                SetName();
                DoEvents(90, chcekprogrssbar);

                //check if there is any new version of this updatemanager
                SelfUpdateDict = new Dictionary<string, Dictionary<string, string>>();
                // CheckForSelfUpdate fills SelfUpdateDict, created just before it, with at most
                // one newer build of this application. When one is found, the main window is
                // hidden, notification mode is saved as on, and the SelfUpdate dialog runs modally
                // with the download folder; loading then continues as normal once it closes.
                if (CheckForSelfUpdate())
                {
                    this.Hide();
                    outility = new utility();
                    outility.IsNotification = true;
                    GetToPath(outility);
                    outility.SaveConfigFile("");
                    SelfUpdate win2 = new SelfUpdate(SelfUpdateDict,topath,this);
                    win2.ShowDialog();
                }
                // ShowInstalledSoftware decides whether the left column lists only the products
                // found on this machine (true) or every product in the catalog except this
                // application itself.
                if(outility.ShowInstalledSoftware)
                {
                    LoadSoftware(true);
                }
                else
                {
                    LoadSoftware(false);
                }
                DoEvents(100, chcekprogrssbar);
                // whichproductclicked survives from an earlier run of this method, so a Retry or a
                // Settings reload tries to reopen the product that was selected before.
                bool isproductclicked = false;
                if (!string.IsNullOrWhiteSpace(whichproductclicked))
                {
                    foreach (Button btn in spdownloadedsoftware.Children.OfType<Button>())
                    {
                        if (btn.Name == ("Btn" + whichproductclicked))
                        {
                            // The click is raised on the stored ProductButtonClicked rather than
                            // on the matching button from the new list. btn_click reads only the
                            // sender's Name, so the same product's updates are rebuilt either way.
                            PerformClick(this.ProductButtonClicked);
                            isproductclicked = true;
                            break;
                        }
                    }
                }
                // Without a remembered product, the first product button is clicked so the right
                // panel shows updates at once. An action left pending by an elevated restart takes
                // precedence over this.
                if (!isproductclicked)
                {
                    if (spdownloadedsoftware.Children.OfType<Button>().Count() > 0 && !Properties.Settings.Default.ActionPending)
                    {
                        foreach (Button btn in spdownloadedsoftware.Children.OfType<Button>())
                        {
                            PerformClick(btn);
                            break;
                        }
                    }
                    else if (Properties.Settings.Default.ActionPending)
                    {
                        // After RestartElevated relaunches with administrator rights, the saved
                        // product and update are clicked again so the install resumes. Clickupdate
                        // raises the click through PerformClick, so InsatllUpdate skips its
                        // dialogs. The flags are then cleared and saved so the replay happens only
                        // once.
                        ClickProduct(Properties.Settings.Default.whichProdcutClickFromsettings.ToLowerInvariant());
                        Clickupdate(Properties.Settings.Default.whichUpdateClickFromsettings);
                        Properties.Settings.Default.ActionPending = false;
                        Properties.Settings.Default.whichProdcutClickFromsettings = "";
                        Properties.Settings.Default.whichUpdateClickFromsettings = "";
                        Properties.Settings.Default.Save();
                    }
                    else
                    {
                        // No product buttons exist, so there is nothing to select, and the panel
                        // shows a fixed message instead of updates.
                        spupdates.Children.Clear();
                        TextBlock tb = new TextBlock() { FontSize = 24, Text = "No WELRITO product found on your computer.", HorizontalAlignment = HorizontalAlignment.Center, Margin = new Thickness(0, 300, 0, 0) };
                        spupdates.Children.Add(tb);
                        if (show)
                        {
                            Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, new Action(delegate { }));
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Web client used to download the update
        /// </summary>
        private WebClient wc;
        /// <summary>
        /// Open Readme file
        /// </summary>
        private WebClient wcreadme;
        /// <summary>
        /// Add the your progress bar
        /// </summary>
        /// <param name="val"> Minimum is 0 and maximum is 100</param>
        /// <param name="pb"> pass your progressbar</param>
        public void DoEvents(double val,ProgressBar pb)
        {
            // The bar moves one unit per step, from its current whole value up to val, and the
            // dispatcher is pumped after each step so every increment is drawn. For example, Value
            // 7 and val 10 give four steps ending at 11. A val below the current value does
            // nothing, and Value cannot pass the bar's Maximum of 100.
            int firstval = (int)pb.Value;
            for (int i = firstval; i <= val; i++)
            {
                pb.Value += 1;
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, new Action(delegate { }));
            }
        }
        /// <summary>
        /// To Check what Welrito Product installed in the sytem
        /// </summary>
        public void SetInstalledSoft()
        {
            // ReadVESTProducts works from the catalog, so the catalog is loaded first. The three
            // results replace any earlier ones, which lets checkUpdate and IsInstalledUpdate call
            // this method again to see installs made since the last read.
            if (ProductSetting is null)
            {
                getProductXML();
            }
            ReadVESTProducts.ReadVESTProducts voutils = new ReadVESTProducts.ReadVESTProducts(ProductSetting);
            WELRITOProducts = voutils.GetVESTProducts();
            WELRITOProductVersions = voutils.GetVESTProductVersions();
            WELRITOProductUpdates = voutils.GetVESTProductUpdates();
            // Only the product list is lowercased, because it is matched against lowercase catalog
            // names. The keys of the version and update dictionaries keep their case, so callers
            // lowercase those keys when comparing.
            for (int i = 0; i < WELRITOProducts.Count; i++)
            {
                WELRITOProducts[i] = WELRITOProducts[i].ToLowerInvariant();
            }
            voutils = null;
        }
        /// <summary>
        /// To Check whether there is any update for UpdateManager
        /// </summary>
        /// <returns></returns>
        public bool CheckForSelfUpdate()
        {
            if (ProductSetting is null)
            {
                getProductXML();
            }
            // The running build comes from the Build app setting with every non-digit removed, so
            // a setting such as 1.2.3 becomes 123. It is compared with catalog builds stripped the
            // same way.
            double BuildNumber = GetBuildNumberwithoutDot(Convert.ToString(ConfigurationManager.AppSettings["Build"]));
            string Version = Convert.ToString(ConfigurationManager.AppSettings["Version"]);
            // Only the catalog product whose name equals AppName is checked, and within it only
            // the version equal to the Version app setting; both are compared case-insensitively.
            foreach (ProductXML.Product product in this.ProductSetting.Products.Product)
            {
                if(product.ProductName.ToLowerInvariant()==this.AppName.ToLowerInvariant())
                {
                    foreach (ProductXML.ProductVersion productversion in product.ProductVersion)
                    {
                        if (productversion.Version.ToLowerInvariant() == Version.ToLowerInvariant())
                        {
                            if (!(productversion.Updates.Update is null))
                            {
                                foreach (ProductXML.Update update in productversion.Updates.Update)
                                {
                                    // The first catalog update with a higher build wins. It is
                                    // stored under the lowercase app name plus version name, and
                                    // the method returns at once, so one call adds only that
                                    // single entry to SelfUpdateDict.
                                    if (GetBuildNumberwithoutDot(update.Buildnumber) > BuildNumber)
                                    {
                                        SelfUpdateDict[this.AppName.ToLowerInvariant()+productversion.VersionName.ToLowerInvariant()] = new Dictionary<string, string>();
                                        // The update's fields are packed into one string of
                                        // (Key=value) groups. SortUpdates and showupdate later
                                        // split it back with a regex at each )( boundary that is
                                        // followed by a word and =, so a value containing that
                                        // pattern would be split wrongly.
                                        SelfUpdateDict[this.AppName.ToLowerInvariant() + productversion.VersionName.ToLowerInvariant()].Add(update.UpdateName, "(Applicability=" + update.Applicability + ")(BuildNumber=" + update.Buildnumber + ")(UpdateInstallInfo=" + update.UpdateInstallInfo + ")(DetailPath=" + update.Detail + ")(ReleaseDate=" + update.ReleaseDate.ToString("MMMM dd, yyyy") + ")(Size=" + update.Size + ")(Comment=" + update.Comment + ")(UpdateID=" + update.UpdateID + ")(ProductName="+this.AppName.ToLowerInvariant()+")");
                                        return true;
                                    }
                                }
                            }
                        }
                    }
                    // The break stops the search after this application's own catalog entry.
                    // Reaching it means no newer build was found, and the method returns false.
                    break;
                }
            }
            return false;
        }
        /// <summary>
        /// To Start the WELRITO Desktop App Update Manager when user login
        /// </summary>
        private void SetStartup()
        {
            // The Run key under the current user starts the executable at login with the /back
            // argument, and the path is quoted so spaces survive. SetValue overwrites the same
            // named value on each call, so repeated initialisation keeps a single entry.
            RegistryKey rk = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Run", true);
            rk.SetValue(AppName, "\"" + Assembly.GetEntryAssembly().Location + "\" /back");
        }
        /// <summary>
        /// Click a particular PRoduct
        /// </summary>
        /// <param name="Productname"></param>
        public void ClickProduct(string Productname)
        {
            try
            {
                // LoadSoftware names product buttons Btn plus the lowercase product name, so the
                // name passed in is lowercased before matching. A missing button leaves nothing
                // clicked, and any exception is ignored.
                string buttonname = "Btn"+Productname.ToLowerInvariant();
                foreach (Button btn in spdownloadedsoftware.Children.OfType<Button>())
                {
                    if (buttonname == btn.Name)
                    {
                        PerformClick(btn);
                        break;
                    }
                }
            }
            catch (Exception e)
            {

            }
        }
        /// <summary>
        /// Click a particular Update
        /// </summary>
        /// <param name="updateid"></param>
        public void Clickupdate(string updateid)
        {
            try
            {
                // Getbuttonpanel returns the button row of the update's card, and the Install or
                // Update button in it is named after the update ID. When the card is not shown the
                // panel is null, the enumeration throws, and the exception is ignored, so nothing
                // is clicked.
                foreach (Button btn in Getbuttonpanel(updateid).Children.OfType<Button>())
                {
                    if (updateid == btn.Name)
                    {
                        PerformClick(btn);
                        break;
                    }
                }
            }
            catch (Exception e)
            {

            }
        }
        /// <summary>
        /// Get the Notification and start to download the update
        /// </summary>
        /// <param name="frompath"></param>
        public void GetUpdateFromNotification(string frompath)
        {
            try
            {
                // This download has no progress or completion handlers attached. When it finishes,
                // updateQueue, updatestate and the cards stay unchanged; only the file lands in
                // the save folder.
                wc = new WebClient();
                wc.DownloadFileAsync(new Uri(frompath), "" + GetSavePath(frompath));
            } 
            catch (Exception e)
            {

            }
        }
        /// <summary>
        /// To give new update notificaion then System is in GIVE NOTIFY state
        /// </summary>
        public void GiveNotificationForInstall()
        {
            // For each installed product, the applicable updates are gathered into a nested
            // dictionary keyed by product. Every checkUpdate path assigns a new dictionary through
            // ref, so reusing odict does not merge one product's updates into another's.
            Dictionary<string, Dictionary<string, Dictionary<string, string>>> Allproductupdateavaialbe = new Dictionary<string, Dictionary<string, Dictionary<string, string>>>();
            Dictionary<string, Dictionary<string, string>> odict = new Dictionary<string, Dictionary<string, string>>();
            foreach (string item in WELRITOProducts)
            {
                // dictName must contain every installed product, because its indexer throws for a
                // missing key. A product counts as hydraw when its full display name contains that
                // word.
                if(dictName[item.ToLowerInvariant()].ToLowerInvariant().Contains("hydraw"))
                {
                    checkUpdate(ref odict, item.ToLowerInvariant(), true);
                }
                else
                {
                    checkUpdate(ref odict, item.ToLowerInvariant(), false);
                }
                Allproductupdateavaialbe.Add(item.ToLowerInvariant(), odict);
            }
            // A fresh utility is used for the settings checks. Automatic install without
            // notification installs directly, and no automatic install with no notification
            // notifies the user. When IsNotifyAboutNewUpdate is set, nothing is sent from here.
            outility = new utility();
            if (outility.IsInstallUpdateAuto && !outility.IsNotifyAboutNewUpdate)
            {
                Notification.InstallUpdateWithoutNotify(Allproductupdateavaialbe, this);
            }
            else if (!outility.IsInstallUpdateAuto && !outility.IsNotifyAboutNewUpdate)
            {
                Notification.NotifyForUpdateorInstall(Allproductupdateavaialbe, true, this);
            }
        }
        /// <summary>
        /// To get the Path where to download file
        /// </summary>
        /// <param name="outility"></param>
        public void GetToPath(utility outility)
        {
            // A saved UpdateSavePath is used only while that folder exists. Otherwise the user's
            // download folder is taken and written back to the settings, so the next call finds
            // it. Either way the result is left in topath, from which the download and install
            // paths are built.
            if (!string.IsNullOrWhiteSpace(outility.UpdateSavePath))
            {
                if (Directory.Exists(outility.UpdateSavePath))
                {
                    topath = outility.UpdateSavePath;
                    return;
                }
            }
            topath = getDownloadFolderPath();
            outility.UpdateSavePath = topath;
            outility.SaveConfigFile("");
        }
        private string getHomePath()
        {
            // On Unix the HOME variable is used; elsewhere the home folder is built from the
            // HOMEDRIVE and HOMEPATH environment variables.
            if (Environment.OSVersion.Platform == PlatformID.Unix) return Environment.GetEnvironmentVariable("HOME");
            else return Environment.ExpandEnvironmentVariables("%HOMEDRIVE%%HOMEPATH%");
        }

        private string getDownloadFolderPath()
        {
            // On Unix this is a Downloads folder under the home directory. On Windows the folder
            // is read from a value of the current user's Explorer Shell Folders registry key, with
            // an empty string as the fallback value.
            if (Environment.OSVersion.Platform == PlatformID.Unix)
            {
                return Path.Combine(getHomePath(), "Downloads");
            }
            else
                return Convert.ToString(Microsoft.Win32.Registry.GetValue(@"HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "{374DE290-123F-4565-9164-39C4925E467B}", string.Empty));
        }
        /// <summary>
        /// To set dictionory name
        /// </summary>
        public void SetName()
        {
            // Product names and version names share one lowercase-keyed dictionary. This lets
            // showupdate title each section by looking up keys such as a product name joined with
            // a version, which resolve only when they equal a catalog VersionName. A later entry
            // with the same key overwrites an earlier one.
            foreach (ProductXML.Product product in ProductSetting.Products.Product)
            {
                dictName[product.ProductName.ToLowerInvariant()] = product.FullName;
                foreach (ProductXML.ProductVersion productVersion in product.ProductVersion)
                {
                    dictName[productVersion.VersionName.ToLowerInvariant()] = productVersion.fullName;
                }
            }
        }
        /// <summary>
        /// Create a full List of Products
        /// </summary>
        /// <returns></returns>
        private List<string> CreateAllProductList()
        {
            // Every catalog product is listed in lowercase, including this application's own
            // entry, which LoadSoftware removes afterwards.
            List<string> products = new List<string>();
            foreach (ProductXML.Product product in ProductSetting.Products.Product)
            {
                products.Add(product.ProductName.ToLowerInvariant());
            }
            return products;
        }
        /// <summary>
        /// Get Fullname of the Product
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public string GetProductFullName(string name)
        {
            // Unknown names give an empty string rather than throwing, so callers can test the
            // result with Contains without a null check.
            if (dictName.Keys.Contains(name.ToLowerInvariant()))
            {
                return dictName[name.ToLowerInvariant()];
            }
            return "";
        }
        /// <summary>
        /// Convert XMLString to XML file
        /// </summary>
        public void getProductXML()
        {
            try
            {
                // The XML text from Proxy.ProductXMLString is parsed, saved into a memory stream
                // and deserialised into ProductSetting. The stream is rewound first because Save
                // leaves its position at the end. Any failure leaves ProductSetting unchanged,
                // which is null on a first attempt.
                var Setting = XDocument.Parse(Proxy.ProductXMLString());
                XmlSerializer serializer = new XmlSerializer(typeof(ProductXML.ProductSetting));
                MemoryStream stream = new MemoryStream();
                Setting.Save(stream);
                stream.Seek(0, SeekOrigin.Begin);
                ProductSetting = (ProductXML.ProductSetting)serializer.Deserialize(stream);
            }
            catch (Exception e)
            {

            }
        }
        /// <summary>
        /// Get update from internet
        /// </summary>
        /// <param name="frompath"></param>
        public void GetUpdate(string frompath)
        {
            try
            {
                // Each call replaces wc with a new client, so cancel_download can only reach the
                // latest download. Progress goes to worker_ProgressChanged, and the end of the
                // download, whether finished, cancelled or failed, goes to
                // client_DownloadFileCompleted. The target file is named after the last segment of
                // the URL.
                Proxy.ProxyChecking();
                wc = new WebClient();
                wc.DownloadProgressChanged += worker_ProgressChanged;
                wc.DownloadFileCompleted += client_DownloadFileCompleted;
                wc.DownloadFileAsync(new Uri(frompath), "" + GetSavePath(frompath));
            }
            catch (Exception e)
            {

            }
        }
        /// <summary>
        /// Download in progess
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void worker_ProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            // mainpb is null after client_DownloadFileCompleted has run and between downloads. The
            // percentage, from 0 to 100, matches the bar's range.
            if (!(mainpb is null))
            {
                mainpb.Value = e.ProgressPercentage;
            }
        }
        /// <summary>
        /// Download Completed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void client_DownloadFileCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            // The completion is matched to the front of updateQueue, which holds the download in
            // progress. The ID is read before Dequeue so its card can still be found. With an
            // empty queue the event is ignored.
            if (updateQueue.Count < 1)
            {
                return;
            }
            string curupdateid = updateQueue.ToArray()[0];
            StackPanel sp = Getbuttonpanel(curupdateid);
            updateQueue.Dequeue();
            bool iscancelclick = false;
            // A cancel and a failure are handled alike, except that a failure also shows its
            // error. The finished ID and every other queued ID return to the update state, with an
            // Update button on any visible card, and the queue is emptied so the remaining
            // downloads do not start.
            if (e.Cancelled || e.Error != null)
            {
                //once user cancel the file downloading, or the download fails
                if (e.Error != null)
                {
                    MessageBox.Show(e.Error.Message, this.Title);
                }
                iscancelclick = true;
                updatestate[curupdateid] = "update";
                foreach (string str in updateQueue)
                {
                    if (updatestate[str] != "update")
                    {
                        StackPanel sp1 = Getbuttonpanel(str);
                        updatestate[str] = "update";
                        if (!(sp1 is null))
                        {
                            sp1.Children.Clear();
                            Button btnupdate = GetUpdateBtn("Update", updatepath[str], str, Color.FromRgb(0, 118, 225));
                            btnupdate.Click += Download_Update;
                            sp1.Children.Add(btnupdate);
                            Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, new Action(delegate { }));
                        }
                    }
                }
                updateQueue = new Queue<string>();
                updatestate[curupdateid] = "update";
                if (!(sp is null))
                {
                    sp.Children.Clear();
                    Button btnupdate = GetUpdateBtn("Update", updatepath[curupdateid], curupdateid, Color.FromRgb(0, 118, 225));
                    btnupdate.Click += Download_Update;
                    sp.Children.Add(btnupdate);
                    // The partial file is deleted so that a later install or CheckfileIsOk does
                    // not find a truncated download. This happens only when the card is visible,
                    // because it sits inside the panel check.
                    if (File.Exists((this.topath + "\\" + this.UpdateName[curupdateid] + ".exe")))
                    {
                        File.Delete((this.topath + "\\" + this.UpdateName[curupdateid] + ".exe"));
                    }
                }
            }
            else
            {
                //once completed
                if (!WELRITOProducts.Contains(updateidforproduct[curupdateid]))
                {
                    // A download for a product that is not installed stops at the
                    // downloadcompleted state and shows text only, since such updates are not
                    // installed here. For an installed product the state becomes install, and the
                    // card offers an Install button for the saved file.
                    updatestate[curupdateid] = "downloadcompleted";
                    if (!(sp is null))
                    {
                        sp.Children.Clear();
                        TextBlock downloadcompleted = new TextBlock() { Text = "Downloaded Successfully", FontSize = 15, Foreground = new SolidColorBrush(Color.FromRgb(54, 184, 130)) };
                        sp.Children.Add(downloadcompleted);
                    }
                }
                else
                {
                    updatestate[curupdateid] = "install";
                    if (!(sp is null))
                    {
                        sp.Children.Clear();
                        Button btninstall = GetUpdateBtn("Install", topath + "\\" + this.UpdateName[curupdateid] + ".exe", curupdateid, Color.FromRgb(46, 184, 123));
                        btninstall.Click += InsatllUpdate;
                        sp.Children.Add(btninstall);
                    }
                }
            }
            // Clearing mainpb and wc marks that no download is running. Download_Update and
            // FileReadyToInstall test mainpb to choose between starting a download and queueing
            // one.
            mainpb = null;
            wc = null;
            // The next queued ID starts directly when its card is not shown. Otherwise its button
            // is clicked so Download_Update draws the progress bar; because the ID is already
            // queued, UpdatetheQueue returns true without adding anything.
            if (updateQueue.Count > 0)
            {
                string str = updateQueue.ToArray()[0];
                StackPanel sp1 = Getbuttonpanel(str);
                if (sp1 is null)
                {
                    updatestate[str] = "downloading";
                    GetUpdate(updatepath[str]);
                }
                else
                {
                    foreach (Button btn in sp1.Children.OfType<Button>())
                    {
                        if (btn.Name == str)
                        {
                            PerformClick(btn);
                            break;
                        }
                    }
                }
            }
            else if(!iscancelclick && DownloadInUpdateID != string.Empty)
            {
                //Download For Install
                string UpdateID = "";
                // When an install needed downloads first, UpdatetheQueue set DownloadInUpdateID.
                // After the last download, the front of InstallQueue is resumed, and
                // DownloadInUpdateID is cleared first so InsatllUpdate no longer sees an install
                // waiting on a download.
                if (InstallQueue.Count > 0)
                {
                    UpdateID = InstallQueue.ToArray()[0];
                }
                else
                {
                    return;
                }
                DownloadInUpdateID = string.Empty;
                // FileReadyToInstall checks the size of the file just downloaded before the
                // install goes on. A code-raised click on the card's Install button then reaches
                // InsatllUpdate without any dialogs.
                if (FileReadyToInstall(UpdateID))
                {
                    StackPanel sp1 = Getbuttonpanel(UpdateID);
                    if (sp1 is null)
                    {
                        updatestate[UpdateID] = "installing";
                        GetInstall(UpdateID);
                    }
                    else
                    {
                        foreach (Button btn in sp1.Children.OfType<Button>())
                        {
                            if (btn.Name == UpdateID)
                            {
                                PerformClick(btn);
                                break;
                            }
                        }
                    }
                }
            }
            else if(!iscancelclick)
            {
                // With no queue left and no install waiting, a successful download in notification
                // mode leads to a fresh pass over every installed product, which notifies the user
                // or installs.
                outility = new utility();
                if (outility.IsNotification)
                {
                    GiveNotificationForInstall();
                }
            }
        }
        /// <summary>
        /// Cancel the download
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cancel_download(object sender, EventArgs e)
        {
            // Cancelling only asks the client to stop. The cleanup runs when
            // client_DownloadFileCompleted receives the cancelled event.
            if (!(mainpb is null) && wc!=null)
            {
                wc.CancelAsync();
            }
        }
        /// <summary>
        /// Getting the save path for the update file
        /// </summary>
        /// <param name="frompath"></param>
        /// <returns></returns>
        public string GetSavePath(string frompath)
        {
            // topath is refreshed before the path is built, and the file keeps the URL's last
            // segment: a URL ending in a/b/Foo-SP1.exe saves as topath\Foo-SP1.exe. Later steps
            // look for UpdateName plus .exe, so they find the file only when the URL ends with
            // that name.
            try
            {
                utility vestproducts = new utility();
                GetToPath(vestproducts);
                vestproducts = null;
                return topath + "\\" + frompath.Split('/').Last();
            }
            catch (Exception ex)
            {
                return null;
            }
        }
        /// <summary>
        /// To reload the window
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Btnretry_Click(object sender, RoutedEventArgs e)
        {
            // Retry reruns the whole initialisation. Because a failed fetch left ProductSetting
            // null, the catalog is requested again.
            InitializeWindow();
        }
        /// <summary>
        /// The product button that was clicked last
        /// </summary>
        Button ProductButtonClicked = null;
        /// <summary>
        /// A image is passed that is clicked, Check all the updates for that particular software required and plot it
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btn_click(object sender, EventArgs e)
        {
            // Product buttons are named Btn plus the product key, so dropping the first three
            // characters gives the key. That key is kept in whichproductclicked, which
            // Download_Update and RestartElevated use later.
            string img_name = (sender as System.Windows.Controls.Button).Name;
            whichproductclicked = img_name.Substring(3, img_name.Length - 3).ToLowerInvariant();
            ProductButtonClicked = (sender as System.Windows.Controls.Button);
            ChangeButtonBackGround((sender as System.Windows.Controls.Button).Name);
            // dictName also holds version names, so only the entry whose key, prefixed with btn,
            // equals the lowercased button name is used. Its updates are rebuilt from scratch into
            // dictupdates and drawn, replacing the right panel.
            foreach (KeyValuePair<string, string> entry in dictName)
            {
                if (img_name.ToLowerInvariant() == "btn" + entry.Key)
                {
                    //need to find out whether the it id hydraw or not
                    bool Ishydraw = false;
                    if (entry.Value.ToLowerInvariant().Contains("hydraw"))
                    {
                        Ishydraw = true;
                    }
                    dictupdates = new Dictionary<string, Dictionary<string, string>>();
                    checkUpdate(ref dictupdates, entry.Key, Ishydraw);
                    showupdate(dictupdates, entry.Key);
                }
            }
        }

        /// <summary>
        /// The clicked product gets a fixed highlight background and every other product button a
        /// transparent one. Buttons named btnsetting, btnabout or btnhelp are left as they are.
        /// Names are compared exactly as given, case included.
        /// </summary>
        private void ChangeButtonBackGround(string product)
        {
            List<string> ignore = new List<string>() { product, "btnsetting", "btnabout", "btnhelp" };
            foreach (Button btn in spdownloadedsoftware.Children.OfType<Button>())
            {
                if (!ignore.Contains(btn.Name))
                {
                    btn.Background =Brushes.Transparent;
                }else if (btn.Name == product)
                {
                    btn.Background = new SolidColorBrush(Color.FromRgb(200,200,200));
                }
            }
        }

        /// <summary>
        /// Updates found for the clicked product
        /// </summary>
        private Dictionary<string, Dictionary<string, string>> dictupdates;
        /// <summary>
        /// Filled by SetInstalledSoft: the installed version strings, keyed by product name, which
        /// GetProductVersionfromproductname reads.
        /// </summary>
        public Dictionary<string,List<string>> WELRITOProductVersions;
        /// <summary>
        /// Also filled by SetInstalledSoft and keyed by product name plus version. Each array's
        /// first item is compared with a catalog UpdateInstallInfo, and its second item is read as
        /// a build number.
        /// </summary>
        public Dictionary<string, List<string[]>> WELRITOProductUpdates;
        /// <summary>
        /// Installed product names, lowercased by SetInstalledSoft. Membership here decides whether
        /// a product's updates can be installed or only downloaded.
        /// </summary>
        public List<string> WELRITOProducts;
        /// <summary>
        /// Created in InitializeWindow right before CheckForSelfUpdate, which is the only method
        /// here that adds entries to it.
        /// </summary>
        private Dictionary<string, Dictionary<string, string>> SelfUpdateDict;

        /// <summary>
        /// Check for updates
        /// </summary>
        /// <param name="updatedict"></param>
        /// <param name="productname"></param>
        /// <param name="Ishydraw"></param>
        public void checkUpdate(ref Dictionary<string, Dictionary<string, string>> updatedict,string productname,bool Ishydraw)
        {
            // A product that is not installed lists every catalog update whose file has not been
            // downloaded yet. For an installed product the installed data is read again first, so
            // installs made since the last check are seen.
            if (!WELRITOProducts.Contains(productname))
            {
                GetAllUpdateForProduct(ref updatedict, productname);
                SortUpdatesForAllProduct(ref updatedict);
            }
            else
            {
                SetInstalledSoft();
                List<string> ProductVersions = GetProductVersionfromproductname(productname);
                // Versions are ordered newest first. The list is the instance stored in
                // WELRITOProductVersions, so the sorting and the removal below change that stored
                // list until SetInstalledSoft replaces it.
                ProductVersions = sortversion(ProductVersions);
                // Names containing hlm are split by version. When the catalog offers hlm2021 and
                // version 2021 is installed, that version is judged by build numbers like a hydraw
                // product, while the other versions are judged by their installed install-info
                // entries; the two results are merged into one dictionary.
                if (productname.Contains("hlm"))
                {
                    bool handlehlm = false;
                    if (SupportForHLM2021())
                    {
                        if (ProductVersions.Contains("2021"))
                        {
                            updatedict = new Dictionary<string, Dictionary<string, string>>();
                            ProductVersions.Remove("2021");
                            if (ProductVersions.Count > 0)
                            {
                                var Update_Install = GetUpdateInsalledForProductVersion(productname, ProductVersions);
                                this.installedupdateforproduct = Update_Install;
                                checkfromhydrawList = false;
                                GetUpdateDictionaryMDTools(ref updatedict, productname, ProductVersions, Update_Install);
                            }
                            List<string> pro2021version = new List<string>() { "2021" };
                            Dictionary<string, Dictionary<string, string>> updatedict1 = new Dictionary<string, Dictionary<string, string>>();
                            var hydrawbuildnumber = GetBuildNumberForHyDraw(productname, pro2021version);
                            this.installedupdateforHydrawproduct = hydrawbuildnumber;
                            // checkfromhydrawList and the two installed-update fields are left for
                            // showupdate, which reads them after this call and, for hlm, sets
                            // checkfromhydrawList again for each version.
                            checkfromhydrawList = true;
                            GetUpdateDictionaryHydarw(ref updatedict1, productname, pro2021version, hydrawbuildnumber);
                            if (updatedict1.Keys.Count > 0)
                            {
                                foreach (KeyValuePair<string,Dictionary<string,string>> keyValuePair in updatedict1)
                                {
                                    updatedict[keyValuePair.Key] = keyValuePair.Value;
                                }
                            }
                        }
                        else
                        {
                            handlehlm = true;
                        } 
                    }
                    else
                    {
                        handlehlm = true;
                    }
                    // In every other hlm case, all installed versions are judged by their
                    // install-info entries.
                    if (handlehlm)
                    {
                        var Update_Install = GetUpdateInsalledForProductVersion(productname, ProductVersions);
                        this.installedupdateforproduct = Update_Install;
                        checkfromhydrawList = false;
                        GetUpdateDictionaryMDTools(ref updatedict, productname, ProductVersions, Update_Install);
                    }

                    
                }
                else if(Ishydraw)
                {
                    // A hydraw product compares the highest installed build of each version with
                    // the catalog builds.
                    var hydrawbuildnumber= GetBuildNumberForHyDraw(productname, ProductVersions);
                    checkfromhydrawList = true;
                    this.installedupdateforHydrawproduct = hydrawbuildnumber;
                    GetUpdateDictionaryHydarw(ref updatedict, productname, ProductVersions, hydrawbuildnumber);
                }
                else
                {
                    // Names containing 700 drop their last three characters to look up installed
                    // updates, so abc700 becomes abc. This matches the shortened keys
                    // GetUpdateDictionaryMDTools builds; the full name is still passed there for
                    // the catalog lookup.
                    string plvprodcutname = productname;
                    if (productname.Contains("700"))
                    {
                        plvprodcutname = productname.Substring(0, productname.Length - 3);
                    }
                    var Update_Install = GetUpdateInsalledForProductVersion(plvprodcutname, ProductVersions);
                    this.installedupdateforproduct = Update_Install;
                    checkfromhydrawList = false;
                    GetUpdateDictionaryMDTools(ref updatedict, productname, ProductVersions, Update_Install);
                }
            }
        }
        /// <summary>
        /// To Sort updates
        /// </summary>
        /// <param name="updatedict"></param>
        private void SortUpdatesForAllProduct(ref Dictionary<string, Dictionary<string, string>> updatedict)
        {
            // The versions are re-added in descending ordinal string order, for example p2021
            // before p2020. The result relies on a freshly built Dictionary enumerating in
            // insertion order.
            if (updatedict.Keys.Count() > 0)
            {
                Dictionary<string, Dictionary<string, string>> UdatdDict = new Dictionary<string, Dictionary<string, string>>();
                var items = from vp in updatedict.Keys.ToList() orderby vp descending select vp;
                foreach (string version in items)
                {
                    UdatdDict.Add(version, updatedict[version]);
                }
                updatedict = UdatdDict;
            }
        }
        /// <summary>
        /// True only when the catalog product named hlm offers a version whose VersionName is
        /// hlm2021. checkUpdate uses this to decide whether version 2021 is judged by build
        /// numbers.
        /// </summary>
        private bool SupportForHLM2021()
        {
            if (ProductSetting is null)
            {
                getProductXML();
            }
            foreach (ProductXML.Product product in this.ProductSetting.Products.Product)
            {
                if (product.ProductName.ToLowerInvariant() == "hlm")
                {
                    foreach (ProductXML.ProductVersion productversion in product.ProductVersion)
                    {
                        if(productversion.VersionName.ToLowerInvariant() == "hlm2021")
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// Download the update
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Download_Update(object sender, EventArgs e)
        {
            //WhenEver user click update the status is changed to downloading
            //Create a List of SoftwareName that we need to Download to make sure we download all the update that are depended one after the other
            //First updatetheust with the name of the software that was depended, using the value associtaed with the key of the ListUpdateRequired dictioary.
            //Then dequeue the updateids 
            string update_id = (sender as System.Windows.Controls.Button).Name;
            // The clicked update is first put back to the update state, because UpdatetheQueue
            // queues only cards in that state.
            updatestate[update_id] = "update";
            // Products not installed here have no dependency chain: the update is queued once and
            // tied to the clicked product for the completion handler. For installed products,
            // UpdatetheQueue queues this update after the cards shown below it in the same
            // section. A refusal empties the whole download queue.
            if (!WELRITOProducts.Contains(whichproductclicked))
            {
                updateidforproduct[update_id] = whichproductclicked;
                if (!updateQueue.Contains(update_id))
                {
                    this.updateQueue.Enqueue(update_id);
                }
            }
            else
            {
                if (!UpdatetheQueue(update_id, ref updateQueue,false))
                {
                    updateQueue = new Queue<string>();
                    return;
                }
            }
            // The front of the queue is what downloads next. When prerequisites were queued ahead
            // of it, this is not the clicked update.
            string SelectedUpdateID = updateQueue.ToArray()[0];
            // A download bar in use means a download is already running, so the clicked card only
            // changes to a waiting Downloading button. Otherwise the front item gets a progress
            // bar and its download starts, and the completion handler later takes the next queued
            // ID.
            if (!(mainpb is null))
            {
                StackPanel sp = Getbuttonpanel(update_id);
                updatestate[update_id] = "waiting";
                if (!(sp is null))
                {
                    sp.Children.Clear();
                    Button downloadbtn = GetUpdateBtn("Downloading", updatepath[update_id], update_id, Color.FromRgb(216, 169, 110));
                    downloadbtn.Click += Download_Update;
                    sp.Children.Add(downloadbtn);
                }
            }
            else 
            {
                StackPanel sp = Getbuttonpanel(SelectedUpdateID);
                updatestate[SelectedUpdateID] = "downloading";
                if (!(sp is null))
                {
                    sp.Children.Clear();
                    SetProgressandCancelButton(SelectedUpdateID, updatepath[SelectedUpdateID], ref sp, true);
                }
                GetUpdate(updatepath[SelectedUpdateID]);
            }
        }
        /// <summary>
        /// Install the update
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void InsatllUpdate(object sender, EventArgs e)
        {
            string update_id = (sender as System.Windows.Controls.Button).Name;
            outility = new utility();
            // A missing or wrongly sized installer stops the install here. By then
            // FileReadyToInstall has already reset the card and may have started a new download.
            if (!FileReadyToInstall(update_id))
            {
                return;
            }
            #region for admin access
            // Clicks raised through PerformClick are treated as consent and go on without
            // elevation. A user click instead offers a restart with administrator rights, and
            // Cancel ends the attempt.
            if (!IsAdmin())
            {
                bool nowindow = true;
                // The call stack is scanned for PerformClick to tell a code-raised click from a
                // user's. PerformClick raises the Click event synchronously, so it stays on the
                // stack while this handler runs.
                System.Diagnostics.StackTrace stackTrace = new System.Diagnostics.StackTrace();           // get call stack
                System.Diagnostics.StackFrame[] stackFrames = stackTrace.GetFrames();  // get method calls (frames)

                // check whether the click was raised from code
                foreach (System.Diagnostics.StackFrame stackFrame in stackFrames)
                {
                    if (stackFrame.GetMethod().Name.Contains("PerformClick"))
                    {
                        nowindow = false;
                    }
                }
                MessageBoxResult messageBoxResult;
                if (!nowindow)
                {
                    messageBoxResult = MessageBoxResult.Yes;
                }
                else
                {
                    messageBoxResult = System.Windows.MessageBox.Show("WELRITO Desktop App Update Manager requires administrator privileges to install updates.\n\nClick OK to restart the application with administrator privileges.", "WELRITO Desktop App Update Manager", System.Windows.MessageBoxButton.OKCancel);
                }
                // The code-raised path always sets Yes, so only the dialog can give OK or Cancel
                // here. OK restarts elevated with the current product and update; anything else
                // returns.
                if (messageBoxResult != MessageBoxResult.Yes)
                {
                    if (messageBoxResult == MessageBoxResult.OK)
                    {
                        RestartElevated(whichproductclicked, update_id);
                        return;
                    }
                    else
                    {
                        return;
                    }
                }
            }
            #endregion
            // The state is set to install so UpdatetheQueue counts this card. The states
            // insatllwaiting and installing use the same spelling wherever they are compared.
            updatestate[update_id] = "install";
            // A false result covers two cases: the user refused the prerequisite prompt, or
            // prerequisites must be downloaded first, in which case UpdatetheQueue has already
            // started those downloads.
            if (!UpdatetheQueue(update_id, ref InstallQueue, true))
            {
                return;
            }
            string CurrentUpdateIDToinstall = InstallQueue.ToArray()[0];
            // An install already running, or an install waiting on downloads, makes this card wait
            // with an Installing... button. Installworker_RunWorkerCompleted or the download
            // handler resumes the queue later.
            if (!(installpb is null) || DownloadInUpdateID != string.Empty)
            {
                updatestate[update_id] = "insatllwaiting";
                StackPanel sp = Getbuttonpanel(update_id);
                if (!(sp is null))
                {
                    sp.Children.Clear();
                    Button btninstall1 = GetUpdateBtn("Installing...", updatepath[update_id], update_id, Color.FromRgb(216, 169, 110));
                    btninstall1.Click += InsatllUpdate;
                    sp.Children.Add(btninstall1);
                }
                //When Installing it waiting for other IDs install it
            }
            else
            {
                // The front of the queue, which may be a prerequisite rather than the clicked
                // update, is checked again. It is then installed in the background with a progress
                // bar and a cancel button.
                if (FileReadyToInstall(CurrentUpdateIDToinstall))
                {
                    updatestate[CurrentUpdateIDToinstall] = "installing";
                    StackPanel sp = Getbuttonpanel(CurrentUpdateIDToinstall);
                    if (!(sp is null))
                    {
                        sp.Children.Clear();
                        SetProgressandCancelButton(CurrentUpdateIDToinstall, updatepath[CurrentUpdateIDToinstall], ref sp, false);
                    }
                    GetInstall(CurrentUpdateIDToinstall);
                }
            }
        }
        /// <summary>
        /// Cancel the install
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cancel_install(object sender, EventArgs e)
        {
            // Killing the installer ends the wait loop in Installworker_RunWorkerCompleted. If
            // Kill throws, oProcess is dropped, and that handler then reports a failed install.
            if (installpb != null && !(oProcess is null))
            {
                try
                {
                    oProcess.Kill();
                }
                catch
                {
                    oProcess = null;
                }
                // CancelAsync marks the worker as cancelled; the completion handler reads
                // e.Cancelled when judging whether the install succeeded.
                Installworker.CancelAsync();
            }
        }
        /// <summary>
        /// Run this in the back ground
        /// </summary>
        /// <param name="updateid"></param>
        private void GetInstall(string updateid)
        {
            // A new worker is created for each install, and its handlers are attached before
            // RunWorkerAsync. DoWork runs off the UI thread, while progress and completion events
            // come back on the UI thread that started it.
            Installworker = new BackgroundWorker();
            this.Installworker.WorkerReportsProgress = true;
            this.Installworker.WorkerSupportsCancellation = true;
            this.Installworker.ProgressChanged += (Installworker_ProgressChanged);
            this.Installworker.RunWorkerCompleted += (Installworker_RunWorkerCompleted);
            Installworker.DoWork += Installworker_DoWork;
            this.Installworker.RunWorkerAsync(updateid);
        }
        /// <summary>
        /// Change the progress bar while installing the update
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Installworker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Reported percentages are animated from the bar's current value by DoEvents. Values
            // at or below it leave the bar unchanged.
            if (!(installpb is null))
            {
                DoEvents(e.ProgressPercentage, installpb);
            }
        }
        /// <summary>
        /// Check the Download file is corrupt?
        /// </summary>
        /// <param name="updateid"></param>
        /// <returns></returns>
        private bool CheckfileIsOk(string updateid)
        {
            string CurrentCulture = Thread.CurrentThread.CurrentCulture.ToString();
            CultureInfo newculture = new CultureInfo("en-US");
            Thread.CurrentThread.CurrentCulture = newculture;
            Thread.CurrentThread.CurrentUICulture = newculture;

            bool IsFileok = false;
            FileInfo actfile = new FileInfo(topath + "\\" + UpdateName[updateid] + ".exe");
            if (actfile.Exists)
            {
                // The catalog size text is split into its number and its letters, so 12.5 MB gives
                // 12.5 and MB.
                string actsize = Regex.Replace(updateSize[updateid], "[^0-9.]", "").ToString(); ;
                string UnitofSize = Regex.Replace(updateSize[updateid], "[^A-Za-z]", "").ToString(); ;
                double actsizeconvertd = Convert.ToDouble(actsize);
                double actsizeindownload = 0;
                // A size in kilobytes passes within 20 KB of the catalog value. Any unit without
                // kb is compared in megabytes within 0.1: for 12.5 MB, a file of 13,107,200 bytes
                // rounds to 12.5 and passes, while one of 13,631,488 bytes rounds to 13.0 and
                // fails.
                if (UnitofSize.ToLowerInvariant().Contains("kb"))
                {
                    actsizeindownload = Math.Round(actfile.Length / 1024.0f, 2);
                    if (actsizeindownload >= actsizeconvertd - 20 && actsizeindownload <= actsizeconvertd + 20)
                    {
                        IsFileok = true;
                    }
                }
                else
                {
                actsizeindownload = Math.Round((actfile.Length / 1048576.0f), 2);
                if (actsizeindownload>=actsizeconvertd-0.1 && actsizeindownload <= actsizeconvertd + 0.1 )
                {
                    IsFileok = true;
                    }
                }
            }
            CultureInfo currentculture = new CultureInfo(CurrentCulture);
            Thread.CurrentThread.CurrentCulture = currentculture;
            Thread.CurrentThread.CurrentUICulture = currentculture;
            return IsFileok;
        }
        /// <summary>
        /// Check Update file is Ok
        /// </summary>
        /// <param name="updateid"></param>
        /// <returns></returns>
        private bool FileReadyToInstall(string updateid,bool showmessgae=true)
        {
            // topath is refreshed first, because every path below is built from it and the setting
            // may have changed.
            utility fileutility = new utility();
            GetToPath(fileutility);
            bool fileisok = CheckfileIsOk(updateid);
            FileInfo actfile = new FileInfo(topath + "\\" + UpdateName[updateid] + ".exe");
            bool nowindow=true;
            // As in InsatllUpdate, PerformClick on the call stack marks a code-raised click. Each
            // dialog is then answered with OK without being shown.
            System.Diagnostics.StackTrace stackTrace = new System.Diagnostics.StackTrace();           // get call stack
            System.Diagnostics.StackFrame[] stackFrames = stackTrace.GetFrames();  // get method calls (frames)

            // check whether the click was raised from code
            foreach (System.Diagnostics.StackFrame stackFrame in stackFrames)
            {
                if (stackFrame.GetMethod().Name.Contains("PerformClick"))
                {
                    nowindow = false;
                }
            }
            bool iscontinue = false, downloadagain = false;
            // Notification mode shows no dialogs and starts no new download; a bad file only
            // resets the state to update.
            if (fileutility.IsNotification)
            {
                iscontinue = false;
                downloadagain = false;
            }
            else if (!actfile.Exists)
            {
                // A missing installer prompts to download it again. Either answer resets the card,
                // and only OK also clicks its new Update button.
                MessageBoxResult messageBoxResult;
                if (!nowindow)
                {
                    messageBoxResult = MessageBoxResult.OK;
                }
                else
                {
                    messageBoxResult = System.Windows.MessageBox.Show("Could not find " + UpdateName[updateid] + " installation file.\nClick OK to download the file.", this.Title, System.Windows.MessageBoxButton.OKCancel);
                }
                if (messageBoxResult == MessageBoxResult.OK)
                {
                    iscontinue = true;
                    downloadagain = true;
                }
                else
                {
                    iscontinue = true;
                    downloadagain = false;
                }
            }
            else if(actfile.Exists  && !fileisok)
            {
                // A file of the wrong size is deleted before the prompt, so it cannot be installed
                // later even if the user cancels.
                File.Delete(topath + "\\" + UpdateName[updateid] + ".exe");
                MessageBoxResult messageBoxResult;
                if (!nowindow)
                {
                    messageBoxResult = MessageBoxResult.OK;
                }
                else
                {
                    messageBoxResult = System.Windows.MessageBox.Show(UpdateName[updateid] + " installation file is either corrupted or the file is not downloaded properly.\n\nClick OK to download file again.", this.Title, System.Windows.MessageBoxButton.OKCancel);
                }
                if (messageBoxResult == MessageBoxResult.OK)
                {
                    iscontinue = true;
                    downloadagain = true;
                }
                else
                {
                    iscontinue = true;
                    downloadagain = false;
                }
            }
            else if (!fileisok)
            {
                iscontinue = true;
                downloadagain = false;
            }
            if (!fileisok)
            {
                updatestate[updateid] = "update";
            }
            // When no download is running, a visible card gets a fresh Update button and its
            // failure text cleared, and a hidden card starts its download directly whatever the
            // answer. When a download is running, the ID is queued behind it in the downloading
            // state.
            if (iscontinue)
            {
                StackPanel spupdate = Getbuttonpanel(updateid);
                updatestate[updateid] = "update";
                if (mainpb is null)
                {
                    if (!(spupdate is null))
                    {
                        SettInstalledFailedPaneltext(updateid, "");
                        spupdate.Children.Clear();
                        Button btnupdate = GetUpdateBtn("Update", updatepath[updateid], updateid, Color.FromRgb(0, 118, 225));
                        btnupdate.Click += Download_Update;
                        spupdate.Children.Add(btnupdate);
                        Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, new Action(delegate { }));
                        if (downloadagain)
                        {
                            PerformClick(btnupdate);
                        }
                    }
                    else
                    {
                        updatestate[updateid] = "downloading";
                        GetUpdate(updatepath[updateid]);
                    }
                }
                else
                {
                    updatestate[updateid] = "downloading";
                    if (!updateQueue.Contains(updateid))
                    {
                        updateQueue.Enqueue(updateid);
                    }
                }

            }
            // Only a size match returns true; callers go on with the install only in that case.
            return fileisok;
        }
        /// <summary>
        /// Extract the update file and install
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Installworker_DoWork(object sender, DoWorkEventArgs e)
        {
            // Progress is reported at fixed steps, because DeployApplications only extracts the
            // archive and starts the installer. Waiting for the installer to end happens in
            // Installworker_RunWorkerCompleted on the UI thread.
            Installworker.ReportProgress(5);
            string Updateid = (string)e.Argument;
            try
            {
                Installworker.ReportProgress(10);
                DeployApplications(Updateid);
            }
            catch (Exception z)
            {
                // Any exception from deployment is shown with the window title, and the worker
                // then ends normally, so the completion handler still runs its checks.
                System.Windows.MessageBox.Show(z.Message, Title);
            }
            
        }
        /// <summary>
        /// Install is completed check everything is installed correctly
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Installworker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (InstallQueue.Count < 1)
            {
                return;
            }
            // The front of InstallQueue is the install that just ran. If it was the install
            // waiting on downloads, that marker is cleared.
            string curupdateid = InstallQueue.ToArray()[0];
            if (DownloadInUpdateID == curupdateid)
            {
                DownloadInUpdateID = string.Empty;
            }
            bool loopbreak = false;
            StackPanel sp = Getbuttonpanel(curupdateid);
            try
            {
                // The loop pumps the dispatcher until the installer process exits, so the window
                // stays responsive. An exception, for example when no process was started or it
                // was dropped, sends every queued install back to an Install button, marks this
                // one failed and empties the queue.
                while (!oProcess.HasExited)
                {
                    Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, new Action(delegate { }));
                }
            }
            catch (Exception ex)
            {
                loopbreak = true;
                foreach (string str in InstallQueue)
                {
                    if (updatestate[str] != "install")
                    {
                        updatestate[str] = "install";
                        StackPanel sp1 = Getbuttonpanel(str);
                        if (!(sp1 is null))
                        {
                            sp1.Children.Clear();
                            Button btninstall = GetUpdateBtn("Install", topath + "\\" + UpdateName[str] + ".exe", str, Color.FromRgb(46, 184, 123));
                            btninstall.Click += InsatllUpdate;
                            sp1.Children.Add(btninstall);
                        }
                    }
                }
                updatestate[curupdateid] = "installFailed";
                SettInstalledFailedPaneltext(curupdateid, "Installation Failed");
                InstallQueue = new Queue<string>();
                installpb = null;
                oProcess = null;
                return;
            }
            // The ID leaves the queue only once its installer has exited.
            InstallQueue.Dequeue();
            // Success needs three things: IsInstalledUpdate finds the update in the freshly read
            // installed data, the worker was not cancelled, and the downloaded installer still
            // exists. Otherwise the queue is reset as on an exception, and this card is marked
            // failed with an Install button again.
            if (!(IsInstalledUpdate(curupdateid) && !e.Cancelled) || !File.Exists(Path.Combine(topath, UpdateName[curupdateid] + ".exe")))
            {
                loopbreak = true;
                updatestate[curupdateid] = "install";
                foreach (string str in InstallQueue)
                {
                    if (updatestate[str] != "install")
                    {
                        updatestate[str] = "install";
                        StackPanel sp1 = Getbuttonpanel(str);
                        if (!(sp1 is null))
                        {
                            sp1.Children.Clear();
                            Button btninstall = GetUpdateBtn("Install", topath + "\\" + UpdateName[str] + ".exe", str, Color.FromRgb(46, 184, 123));
                            btninstall.Click += InsatllUpdate;
                            sp1.Children.Add(btninstall);
                            Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, new Action(delegate { }));
                        }
                    }
                }
                updatestate[curupdateid] = "installFailed";
                SettInstalledFailedPaneltext(curupdateid, "Installation Failed");
                InstallQueue = new Queue<string>();
                installpb = null;
                oProcess = null;
                if (!(sp is null))
                {
                    sp.Children.Clear();
                    Button btninstall = GetUpdateBtn("Install", topath + "\\" + UpdateName[curupdateid] + ".exe", curupdateid, Color.FromRgb(46, 184, 123));
                    btninstall.Click += InsatllUpdate;
                    sp.Children.Add(btninstall);
                }
            }
            else
            {
                updatestate[curupdateid] = "installSuccess";
                SettInstalledFailedPaneltext(curupdateid, "");

                // installviaus records the updates installed in this session. The list builders
                // keep these listed even though they are installed, so the card can show Installed
                // Successfully until Window_Closing clears the list.
                this.installviaus.Add(curupdateid);
                //If the install is successfull
                if (!(sp is null))
                {
                    sp.Children.Clear();
                    TextBlock installsucess = new TextBlock() { Text = "Installed Successfully", FontSize = 15, Foreground = new SolidColorBrush(Color.FromRgb(54, 184, 130)) };
                    sp.Children.Add(installsucess);
                    Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, new Action(delegate { }));
                }
                outility = new utility();
                if (outility.IsNotification)
                {
                    // The notification icon path is built from the product name, under an Image
                    // Resource folder two levels above the application folder.
                    string z = AppDomain.CurrentDomain.BaseDirectory;
                    string updatenamewithoutdash = GetUpdateNameWithOutDash(UpdateName[curupdateid]);
                    string iconpath = string.Format("{0}Image Resource\\" + this.updateidforproduct[curupdateid].ToLowerInvariant() + ".ico", Path.GetFullPath(Path.Combine(z, @"..\..\")));
                    Notification.GiveNotificationForupdateorInstall(updatenamewithoutdash, "", iconpath, updateidforproduct[curupdateid].ToLowerInvariant(), curupdateid, true,true,this);
                }
                installpb = null;
                oProcess = null;
                // The next queued install runs directly when its card is hidden, or through its
                // Install button so InsatllUpdate redraws the card. The code-raised click skips
                // every dialog.
                if (InstallQueue.Count > 0)
                {
                    string Updateid = InstallQueue.ToArray()[0];
                    if (FileReadyToInstall(Updateid))
                    {
                        StackPanel spinstall = Getbuttonpanel(Updateid);
                        if (spinstall is null)
                        {
                            updatestate[Updateid] = "installing";
                            GetInstall(Updateid);
                        }
                        else
                        {
                            foreach (Button btn in spinstall.Children.OfType<Button>())
                            {
                                if (btn.Name == Updateid)
                                {
                                    PerformClick(btn);
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Check the install was success and the install update information in the following location HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstal
        /// </summary>
        /// <param name="updateid"></param>
        /// <returns></returns>
        private bool IsInstalledUpdate(string updateid)
        {
            // Installed data is read again so the install that just finished is visible.
            SetInstalledSoft();
            bool IsHydraw = false;
            // The installed-update keys are indexed by their lowercase form, and the section key
            // saved for this update is looked up there. A key missing on either side makes the
            // lookup throw, and the method returns false.
            Dictionary<string, string> temp = new Dictionary<string, string>();
            foreach (string str in this.WELRITOProductUpdates.Keys)
            {
                temp[str.ToLowerInvariant()] = str;
            }
            List<string[]> allupdateinformationforthisproduct = new List<string[]>();
            try
            {
                allupdateinformationforthisproduct = WELRITOProductUpdates[temp[updateidwithproductversionforinstall[updateid]]];
                if (allupdateinformationforthisproduct is null)
                {
                    return false;
                }
            }
            catch(Exception a)
            {
                return false;
            }
            
            // An update counts as hydraw when its product's full name contains hydraw. The
            // exception is hlm versions above 2021, which are checked by install info instead; a
            // section key hlm2022, for example, gives the digits 2022.
            if (GetProductFullName(updateidforproduct[updateid]).ToLowerInvariant().Contains("hydraw"))
            {
                IsHydraw = true;
                if (updateidforproduct[updateid].ToLowerInvariant().Contains("hlm"))
                {
                    string mdtoolsoversion = new string(updateidwithproductversionforinstall[updateid].ToArray().Where(char.IsDigit).ToArray());
                    int mdtoolsinstalledproductverion = 0;
                    try
                    {
                        mdtoolsinstalledproductverion = int.Parse(mdtoolsoversion);
                    }
                    catch
                    {

                    }
                    if(mdtoolsinstalledproductverion > 2021)
                    {
                        IsHydraw = false;
                    }
                }
            }
            else
            {
                IsHydraw = false;
            }
            if (IsHydraw)
            {
                string hydrawbuildnumber = string.Empty;
                // The build read is the second item of the last installed entry. It is compared as
                // text after removing everything but digits and dots, so a stored 3.2.1 matches an
                // installed v3.2.1.
                foreach (string[] str in allupdateinformationforthisproduct)
                {
                    hydrawbuildnumber = str[1];
                }
                if (buildnumberforhydraw[updateid] == Regex.Replace(hydrawbuildnumber, "[^0-9.]", ""))
                {
                    //if hydraw buildnumber is found and true
                    return true;
                }
            }
            else
            {
                // Other products pass when the first item of any installed entry equals the
                // install info stored for the update.
                List<string> MdTools_hotfixorsp = new List<string>();
                foreach (string[] str in allupdateinformationforthisproduct)
                {
                    MdTools_hotfixorsp.Add(str[0]);
                }
                if (MdTools_hotfixorsp.Contains(SPorHotfixForOther[updateid]))
                {
                    return true;
                }
            }
            return false;
        }
        #region Click the particular button
        /// <summary>
        /// To click the Button inside the code
        /// </summary>
        /// <param name="btn"></param>
        public void PerformClick(Button btn)
        {
            // Raising ClickEvent runs the Click handlers synchronously, so PerformClick stays on
            // the call stack while they run. InsatllUpdate, FileReadyToInstall and
            // ShowMessageForDownloadAndInstall look for it there to skip their dialogs.
            btn.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent));
        }
        #endregion
        /// <summary>
        /// Perform all the updation in the Queue
        /// </summary>
        /// <param name="UpdateID"></param>
        /// <param name="que"></param>
        /// <param name="IsInstall"></param>
        /// <returns></returns>
        private bool UpdatetheQueue(string UpdateID, ref Queue<string> que, bool IsInstall)
        {
            // Downloads queue cards in the update state; installs queue cards in the install or
            // installFailed state.
            List<string> checkupdatestate = new List<string>();
            if (IsInstall)
            {
                checkupdatestate.Add("install");
                checkupdatestate.Add("installFailed");
            }
            else
            {
                checkupdatestate.Add("update");
            }
            List<string> Addtoque = new List<string>();

            bool isheading = false;
            bool ismainupdate = false;
            Button ClickMainUpdate = null;
            // The panel is scanned in display order. The TextBlock heading saved for this update
            // opens its section, and Border cards follow until the next non-Border child ends it.
            // Cards before the clicked one are skipped; the clicked card and every card after it
            // are considered.
            foreach (var child in this.spupdates.Children)
            {
                if (isheading)
                {
                    if (child is Border)
                    {
                        if (ismainupdate)
                        {
                            if (checkupdatestate.Contains(updatestate[(child as Border).Name]))
                            {
                                if (!que.Contains((child as Border).Name.Trim()))
                                {
                                    Addtoque.Add((child as Border).Name);
                                }
                            }
                            // For an install, the first following card whose state string is
                            // contained in update still needs downloading. Its button is kept so
                            // the downloads can be started before anything installs.
                            if (ClickMainUpdate is null && IsInstall && "update".Contains(updatestate[(child as Border).Name]))
                            {
                                foreach (Button button in Getbuttonpanel((child as Border).Name).Children.OfType<Button>())
                                {
                                    ClickMainUpdate = button;
                                    break;
                                }
                            }
                            else if (checkupdatestate.Contains(updatestate[(child as Border).Name]) && IsInstall && !CheckfileIsOk((child as Border).Name))
                            {
                                // A following card marked for install whose file fails the size
                                // check is turned back into an Update card. It becomes the
                                // download to start if none was chosen yet.
                                updatestate[(child as Border).Name] = "update";
                                StackPanel sp = Getbuttonpanel((child as Border).Name);
                                sp.Children.Clear();
                                Button btnupdate = GetUpdateBtn("Update", updatepath[(child as Border).Name], (child as Border).Name, Color.FromRgb(0, 118, 225));
                                btnupdate.Click += Download_Update;
                                sp.Children.Add(btnupdate);
                                if (ClickMainUpdate is null)
                                {
                                    ClickMainUpdate = btnupdate;
                                }
                            }

                        }
                        else if ((child as Border).Name == UpdateID)
                        {

                            if (checkupdatestate.Contains(updatestate[(child as Border).Name]))
                            {
                                if (!que.Contains((child as Border).Name.Trim()))
                                {
                                    Addtoque.Add((child as Border).Name);
                                }
                            }
                            ismainupdate = true;
                        }
                    }
                    else
                    {
                        isheading = false;
                        break;
                    }

                }
                else
                {
                    if (child is TextBlock && (child as TextBlock).Text.Trim() == this.updateheading[UpdateID])
                    {
                        isheading = true;
                    }
                }
            }
            // Reversing puts the cards shown last first, so the bottom card of the section is
            // handled first and the clicked update last. For cards A, B and C shown below the
            // clicked T, the order becomes C, B, A, T.
            Addtoque.Reverse();
            outility = new utility();
            // Both branches make the same call. The answer is true without a prompt in
            // notification mode or for code-raised clicks.
            bool moveon = false;
            if (IsInstall && !(ClickMainUpdate is null))
            {
                moveon = ShowMessageForDownloadAndInstall(UpdateID, IsInstall, outility);
            }
            else
            {
                moveon = ShowMessageForDownloadAndInstall(UpdateID, IsInstall, outility);
            }
            // When an install needs downloads first, the whole chain is queued for install and
            // DownloadInUpdateID marks the wait. The chosen card's download is started by a
            // code-raised click, and false stops InsatllUpdate so the install resumes after the
            // downloads.
            if (IsInstall && !(ClickMainUpdate is null))
            {
                if (moveon)
                {
                    if(DownloadInUpdateID == string.Empty)
                    {
                        DownloadInUpdateID = UpdateID;
                    }
                    if (!(Addtoque.Count < 1))
                    {
                        foreach (string item in Addtoque)
                        {
                            if (!que.Contains(item.ToString().Trim()))
                            {
                                que.Enqueue(item.ToString().Trim());
                            }
                        }

                    }
                    PerformClick(ClickMainUpdate);
                    return false;
                }
                else
                {
                    return false;
                }
            }
            else if (Addtoque.Count == 1)
            {
                // A single card needs no prompt and is queued at once.
                if (!que.Contains(Addtoque[0].ToString().Trim()))
                {
                    que.Enqueue(Addtoque[0]);
                }
                return true;
            }
            else if (Addtoque.Count>1)
            {
                // Several cards are queued silently in notification mode, and otherwise only after
                // the user confirms the prompt.
                outility = new utility();
                if (outility.IsNotification)
                {
                    foreach (string item in Addtoque)
                    {
                        if (!que.Contains(item.ToString().Trim()))
                        {
                            que.Enqueue(item.ToString().Trim());
                        }
                    }
                    return true;
                }
                else if (moveon)
                {
                    foreach (string item in Addtoque)
                    {
                        if (!que.Contains(item.ToString().Trim()))
                        {
                            que.Enqueue(item.ToString().Trim());
                        }
                    }
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                // With nothing new to add, true is returned only when the update is already
                // queued. This is the case when a code-raised click resumes a queued download or
                // install.
                if (Addtoque.Count == 0)
                {
                    if (que.Contains(UpdateID))
                    {
                        return true;
                    }
                }
                return false;
            }
        }
        /// <summary>
        /// Show for DownloadAndInstall
        /// </summary>
        /// <param name="UpdateID"></param>
        /// <param name="IsInstall"></param>
        /// <param name="outility"></param>
        /// <returns></returns>
        private bool ShowMessageForDownloadAndInstall(string UpdateID, bool IsInstall, utility outility)
        {
            // Notification mode and code-raised clicks count as consent, without a prompt.
            if (outility.IsNotification)
            {
                return true;
            }
            System.Diagnostics.StackTrace stackTrace = new System.Diagnostics.StackTrace();           // get call stack
            System.Diagnostics.StackFrame[] stackFrames = stackTrace.GetFrames();  // get method calls (frames)

            // check whether the click was raised from code
            foreach (System.Diagnostics.StackFrame stackFrame in stackFrames)
            {
                if (stackFrame.GetMethod().Name.Contains("PerformClick"))
                {
                    return true;
                }
            }
            // The same section scan as in UpdatetheQueue collects, for downloads, the cards still
            // in the update state and, for installs, the cards not yet installed in this session.
            List<string> checkupdatestate = new List<string>();
            if (IsInstall)
            {
                checkupdatestate.Add("installSuccess");
            }
            else
            {
                checkupdatestate.Add("update");
            }
            List<string> Addtoque = new List<string>();
            bool isheading = false;
            bool ismainupdate = false;
            foreach (var child in this.spupdates.Children)
            {
                if (isheading)
                {
                    if (child is Border)
                    {
                        if (ismainupdate)
                        {
                            if (!IsInstall)
                            {
                                if (checkupdatestate.Contains(updatestate[(child as Border).Name]))
                                {
                                    Addtoque.Add((child as Border).Name);
                                }
                            }
                            else
                            {
                                if (!checkupdatestate.Contains(updatestate[(child as Border).Name]))
                                {
                                    Addtoque.Add((child as Border).Name);
                                }
                            }
                        }
                        else if ((child as Border).Name == UpdateID)
                        {
                            if (!IsInstall)
                            {
                                if (checkupdatestate.Contains(updatestate[(child as Border).Name]))
                                {
                                    Addtoque.Add((child as Border).Name);
                                }
                            }
                            else
                            {
                                if (!checkupdatestate.Contains(updatestate[(child as Border).Name]))
                                {
                                    Addtoque.Add((child as Border).Name);
                                }
                            }
                            ismainupdate = true;
                        }
                    }
                    else
                    {
                        isheading = false;
                        break;
                    }

                }
                else
                {
                    if (child is TextBlock && (child as TextBlock).Text.Trim() == this.updateheading[UpdateID])
                    {
                        isheading = true;
                    }
                }
            }
            // After reversing, the clicked update is last, and the others are named before it:
            // cards A, B, C, T give "A, B and C", and A, T gives "A" alone. A prompt appears only
            // with more than one card; a single card returns false.
            Addtoque.Reverse();
            if(Addtoque.Count > 1)
            {
                string messageinformation = "";
                for (int i = 0; i < Addtoque.Count - 2; i++)
                {
                    if (i > 0)
                    {
                        messageinformation += ", ";
                    }
                    messageinformation += GetUpdateNameWithOutDash(UpdateName[Addtoque[i]]);
                }
                if (Addtoque.Count > 2)
                {
                    messageinformation += " and ";
                }
                messageinformation += GetUpdateNameWithOutDash(UpdateName[Addtoque[Addtoque.Count - 2]]);
                string dependedon = messageinformation + (" should be installed");
                dependedon = dependedon + " before installing the " + GetUpdateNameWithOutDash(UpdateName[UpdateID]) + ".\n\nClick OK to Continue.";
                // The prompt uses a Windows Forms message box, and only OK returns true.
                if (System.Windows.Forms.DialogResult.OK == System.Windows.Forms.MessageBox.Show(dependedon, Title, System.Windows.Forms.MessageBoxButtons.OKCancel))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Open the settings window and reload
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SettingsButton_click(object sender, RoutedEventArgs e)
        {
            // Settings opens modally over this window, and the whole window is then rebuilt so
            // changed settings such as ShowInstalledSoftware or the save folder take effect. The
            // catalog already loaded is reused.
            Settings win2 = new Settings();
            win2.Owner = this;
            win2.ShowDialog();
            this.InitializeWindow();
        }
        /// <summary>
        /// To open the help documentation
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void helpButton_click(object sender, RoutedEventArgs e)
        {
            // The Help app setting is passed to the shell, which opens it with its default
            // handler.
            System.Diagnostics.Process.Start(Convert.ToString(ConfigurationManager.AppSettings["Help"]));
        }
        /// <summary>
        /// To open about user control or window
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void AboutButton_click(object sender, RoutedEventArgs e)
        {
            AboutDalriRio win2 = new AboutDalriRio();
            win2.Owner = this;
            win2.ShowDialog();
        }
        /// <summary>
        /// Open the readme documentation using the link
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void readme_click(object sender, RoutedEventArgs e)
        {
            // The hyperlink's Tag holds the release-notes address built in Loadupadtes, and the
            // shell opens it.
            string readmelink = (sender as System.Windows.Documents.Hyperlink).Tag.ToString();
            Process.Start(readmelink);
        }
        /// <summary>
        /// To Open the readme Documentation from temp folder
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void clientreadme_DownloadFileCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            // ReadMe.pdf in the temp folder is opened only when the download was not cancelled;
            // the client is dropped either way.
            if (!e.Cancelled)
            {
                if (File.Exists(Path.Combine(Path.GetTempPath(), "ReadMe.pdf")))
                {
                    Process.Start(Path.Combine(Path.GetTempPath(), "ReadMe.pdf"));
                }
            }
            wcreadme = null;
        }
        /// <summary>
        /// If no Welrito installed in your machine all the update
        /// </summary>
        /// <param name="odict"></param>
        /// <param name="proname"></param>
        private void GetAllUpdateForProduct(ref Dictionary<string, Dictionary<string, string>> odict, string proname)
        {
            if (ProductSetting is null)
            {
                getProductXML();
            }
            // Each catalog version of the product gets its own entry, keyed by the lowercase
            // VersionName. Updates whose installer already sits in topath are left out, and a
            // version whose update list cannot be read keeps an empty entry.
            odict = new Dictionary<string, Dictionary<string, string>>();
            foreach (ProductXML.Product product in this.ProductSetting.Products.Product)
            {
                if (product.ProductName.ToLowerInvariant() == proname)
                {
                    foreach (ProductXML.ProductVersion productversion in product.ProductVersion)
                    {
                        odict[productversion.VersionName.ToLowerInvariant()] = new Dictionary<string, string>();
                        try
                        {
                            foreach (ProductXML.Update update in productversion.Updates.Update)
                            {
                                if (!File.Exists(this.topath + "\\" + update.UpdateName + ".exe"))
                                {
                                    odict[productversion.VersionName.ToLowerInvariant()].Add(update.UpdateName, "(Applicability=" + update.Applicability + ")(BuildNumber=" + update.Buildnumber + ")(UpdateInstallInfo=" + update.UpdateInstallInfo + ")(DetailPath=" + update.Detail + ")(ReleaseDate=" + update.ReleaseDate.ToString("MMMM dd, yyyy") + ")(Size=" + update.Size + ")(Comment=" + update.Comment + ")(UpdateID=" + update.UpdateID + ")(ProductName="+proname+")");
                                }
                            }
                        }
                        catch (Exception e)
                        {
                            odict[productversion.VersionName.ToLowerInvariant()] = new Dictionary<string, string>();
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Get ALl ProductVersions for a particular Productname
        /// </summary>
        /// <param name="Productname"></param>
        /// <returns></returns>
        private List<string> GetProductVersionfromproductname(string Productname)
        {
            if (ProductSetting is null)
            {
                getProductXML();
            }
            // Product names are matched case-insensitively. Null means the product has no
            // installed versions on record, and GetUpdateInsalledForProductVersion and
            // GetBuildNumberForHyDraw pass that on as null.
            foreach (KeyValuePair<string,List<string>> keyValuePair in WELRITOProductVersions)
            {
                if(keyValuePair.Key.ToLowerInvariant() == Productname.ToLowerInvariant())
                {
                    return keyValuePair.Value;
                }
            }
            return null;
        }
        /// <summary>
        /// Get INstalledUpate for a given product
        /// </summary>
        /// <param name="Productname"></param>
        /// <param name="prover"></param>
        /// <returns></returns>
        private Dictionary<string,List<string>> GetUpdateInsalledForProductVersion(string Productname, List<string> prover)
        {
            if (prover is null)
            {
                return null;
            }
            if (ProductSetting is null)
            {
                getProductXML();
            }
            Dictionary<string, List<string>> Updateinfo = new Dictionary<string, List<string>>();
            // Each installed version gets a key of product plus version, so abc plus 2020 gives
            // abc2020, holding the first item of each installed entry. A version with no entry
            // keeps an empty list.
            foreach (string item in prover)
            {
                Updateinfo[Productname+item] = new List<string>();
                foreach (KeyValuePair<string, List<string[]>> keyValuePair in this.WELRITOProductUpdates)
                {
                    if (keyValuePair.Key.ToLowerInvariant() == (Productname+item).ToLowerInvariant() && !(keyValuePair.Value is null))
                    {
                        foreach (var str in keyValuePair.Value)
                        {
                            Updateinfo[Productname+item].Add(str[0]);
                        }
                        break;
                    }
                }
            }
            return Updateinfo;
        }
        /// <summary>
        /// Get BUild Number for hydraw
        /// </summary>
        /// <param name="Productname"></param>
        /// <param name="prover"></param>
        /// <returns></returns>
        private Dictionary<string,double> GetBuildNumberForHyDraw(string Productname, List<string> prover)
        {
            if (prover is null)
            {
                return null;
            }
            if (ProductSetting is null)
            {
                getProductXML();
            }
            Dictionary<string, double> Updateinfo = new Dictionary<string, double>();
            foreach (string item in prover)
            {
                // Each version starts at 0 and keeps the highest installed build with non-digits
                // removed. Entries 1.2.3 and 1.3.0 give 123 and 130, so 130 is kept.
                Updateinfo[Productname + item] = 0;
                foreach (KeyValuePair<string, List<string[]>> keyValuePair in this.WELRITOProductUpdates)
                {
                    if (keyValuePair.Key.ToLowerInvariant() == (Productname + item).ToLowerInvariant())
                    {
                        foreach (var str in keyValuePair.Value)
                        {
                            if(GetBuildNumberwithoutDot(str[1])>Updateinfo[Productname + item])
                            {
                                Updateinfo[Productname + item] = GetBuildNumberwithoutDot(str[1]);
                            }
                        }
                    }
                }
            }
            return Updateinfo;
        }
        /// <summary>
        /// To Get Update dictionary
        /// </summary>
        /// <param name="odict"></param>
        /// <param name="Productname"></param>
        /// <param name="ProVer"></param>
        /// <param name="updatepresent"></param>
        private void GetUpdateDictionaryMDTools(ref Dictionary<string, Dictionary<string, string>> odict, string Productname, List<string> ProVer, Dictionary<string, List<string>> updatepresent)
        {
            if (ProductSetting is null)
            {
                getProductXML();
            }
            // Names containing 7 lose their last three characters in the section keys, so the keys
            // match those of installed updates, which checkUpdate builds the same way for names
            // containing 700.
            odict = new Dictionary<string, Dictionary<string, string>>();
            string so = Productname;
            if (Productname.Contains("7"))
            {
                so = Productname.Substring(0, Productname.Length - 3);
            }
            foreach (string oVer in ProVer)
            {
                foreach (ProductXML.Product product in this.ProductSetting.Products.Product)
                {
                    // Products are matched by lowercase name, while versions must equal the
                    // catalog Version exactly.
                    if (product.ProductName.ToLowerInvariant() == Productname)
                    {
                        foreach (ProductXML.ProductVersion productversion in product.ProductVersion)
                        {
                            if (oVer == productversion.Version)
                            {
                                odict[so+oVer] = new Dictionary<string, string>();
                                try
                                {
                                    bool addnextAlso = false;
                                    foreach (ProductXML.Update update in productversion.Updates.Update)
                                    {
                                        // Catalog updates are read in order. Leading ones already
                                        // installed are skipped unless they were installed in this
                                        // session, and from the first missing one on, every later
                                        // update is listed too. With U1 and U3 installed out of
                                        // U1, U2, U3, the list is U2, U3, and U3 later shows the
                                        // reinstall warning.
                                        if (addnextAlso)
                                            odict[so + oVer].Add(update.UpdateName, "(Applicability=" + update.Applicability + ")(BuildNumber=" + update.Buildnumber + ")(UpdateInstallInfo=" + update.UpdateInstallInfo + ")(DetailPath=" + update.Detail + ")(ReleaseDate=" + update.ReleaseDate.ToString("MMMM dd, yyyy") + ")(Size=" + update.Size + ")(Comment=" + update.Comment + ")(UpdateID=" + update.UpdateID + ")(ProductName="+Productname+")");
                                        else
                                        {
                                            if (!updatepresent[so + oVer].Contains(update.UpdateInstallInfo)|| this.installviaus.Contains(update.UpdateID))
                                            {
                                                addnextAlso = true;
                                                odict[so + oVer].Add(update.UpdateName, "(Applicability=" + update.Applicability + ")(BuildNumber=" + update.Buildnumber + ")(UpdateInstallInfo=" + update.UpdateInstallInfo + ")(DetailPath=" + update.Detail + ")(ReleaseDate=" + update.ReleaseDate.ToString("MMMM dd, yyyy") + ")(Size=" + update.Size + ")(Comment=" + update.Comment + ")(UpdateID=" + update.UpdateID + ")(ProductName="+Productname+")");

                                            }

                                        }
                                    }
                                }
                                catch (Exception e)
                                {
                                    odict[so + oVer] = new Dictionary<string, string>();
                                }
                            }
                        }
                        break;
                    }
                }
            }
            // SortUpdates then trims service packs and the leading updates that are already
            // installed.
            SortUpdates(ref odict,false,updatepresent);
        }

        /// <summary>
        /// Each section is trimmed in two passes. The section key must exist in updatepresent or
        /// InstalledBuildNumber, whichever applies, or the lookups throw.
        /// </summary>
        private void SortUpdates(ref Dictionary<string, Dictionary<string, string>> UpdatesDict,bool IsHydraw, Dictionary<string, List<string>> updatepresent=null, Dictionary<string, double> InstalledBuildNumber = null)
        {
            foreach (KeyValuePair<string, Dictionary<string, string>> keyValuePair in UpdatesDict)
            {
                // The first pass walks a section from its last update back. Reverse buffers the
                // entries, so removing from the dictionary during the walk is allowed. At the
                // first update whose install info contains sp, that update is dropped if already
                // installed outside this session, and every earlier one is dropped: H1, SP2, H3
                // with nothing installed gives SP2, H3.
                var ss = UpdatesDict[keyValuePair.Key].Reverse();
                bool markedremove = false;
                bool noneedtocheckthenext = true;
                foreach (KeyValuePair<string, string> keyValuePair2 in ss)
                {
                    // Stripping the outer brackets and splitting at each )( before a Key= gives
                    // Key=value items. Each item is split at its first = only, so a value may
                    // itself contain =.
                    string[] data = Regex.Split(keyValuePair2.Value.Substring(1, keyValuePair2.Value.Length - 2), @"\)\((?=\w+=)");
                    Dictionary<string, string> updateinformation = data.Select(item => item.Split(new[] { '=' }, 2)).ToDictionary(s => s[0], s => s[1]);
                    if (markedremove)
                    {
                        UpdatesDict[keyValuePair.Key].Remove(keyValuePair2.Key);
                    }
                    else if (updateinformation["UpdateInstallInfo"].ToLowerInvariant().Contains("sp"))
                    {
                        if (IsHydraw)
                        {
                            if (InstalledBuildNumber[keyValuePair.Key] >=GetBuildNumberwithoutDot(updateinformation["BuildNumber"])&&!this.installviaus.Contains(updateinformation["UpdateID"]))
                            {
                                UpdatesDict[keyValuePair.Key].Remove(keyValuePair2.Key);
                            }
                        }
                        else
                        {
                            if ((updatepresent[keyValuePair.Key].Contains(updateinformation["UpdateInstallInfo"])&&!this.installviaus.Contains(updateinformation["UpdateID"])))
                            {
                                UpdatesDict[keyValuePair.Key].Remove(keyValuePair2.Key);
                            }
                        }
                        markedremove = true;
                    }
                }
                // The second pass walks a copy from the front. For non-hydraw sections, leading
                // updates already installed outside this session are removed until the first one
                // that is not. For hydraw sections the flag is never cleared, so every update
                // whose build is at or below the installed build is removed wherever it sits.
                Dictionary<string, string> UpdatesDictiitem = new Dictionary<string, string>();
                foreach (KeyValuePair<string, string> keyValuePair2 in keyValuePair.Value)
                {
                    UpdatesDictiitem[keyValuePair2.Key] = keyValuePair2.Value;
                }
                foreach (KeyValuePair<string, string> keyValuePair2 in UpdatesDictiitem)
                {
                    string[] data = Regex.Split(keyValuePair2.Value.Substring(1, keyValuePair2.Value.Length - 2), @"\)\((?=\w+=)");
                    Dictionary<string, string> updateinformation = data.Select(item => item.Split(new[] { '=' }, 2)).ToDictionary(s => s[0], s => s[1]);
                    if (noneedtocheckthenext)
                    {
                        if (IsHydraw)
                        {
                            if (InstalledBuildNumber[keyValuePair.Key] >= GetBuildNumberwithoutDot(updateinformation["BuildNumber"]) && !this.installviaus.Contains(updateinformation["UpdateID"]))
                            {
                                UpdatesDict[keyValuePair.Key].Remove(keyValuePair2.Key);
                            }
                        }
                        else
                        {
                            if ((updatepresent[keyValuePair.Key].Contains(updateinformation["UpdateInstallInfo"]) && !this.installviaus.Contains(updateinformation["UpdateID"])))
                            {
                                UpdatesDict[keyValuePair.Key].Remove(keyValuePair2.Key);
                            }
                            else
                            {
                                noneedtocheckthenext = false;
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Get Update dictionary for Hydraw
        /// </summary>
        /// <param name="odict"></param>
        /// <param name="Productname"></param>
        /// <param name="ProVer"></param>
        /// <param name="InstalledBuildNumber"></param>
        private void GetUpdateDictionaryHydarw(ref Dictionary<string, Dictionary<string, string>> odict, string Productname, List<string> ProVer, Dictionary<string, double> InstalledBuildNumber)
        {
            if (ProductSetting is null)
            {
                getProductXML();
            }
            odict = new Dictionary<string, Dictionary<string, string>>();
            foreach (string oVer in ProVer)
            {
                foreach (ProductXML.Product product in this.ProductSetting.Products.Product)
                {
                    if (product.ProductName.ToLowerInvariant() == Productname)
                    {
                        foreach (ProductXML.ProductVersion productversion in product.ProductVersion)
                        {
                            if (oVer == productversion.Version)
                            {
                                odict[Productname+oVer] = new Dictionary<string, string>();
                                try
                                {
                                    bool addnextAlso = false;
                                    foreach (ProductXML.Update update in productversion.Updates.Update)
                                    {
                                        if (addnextAlso)
                                            odict[Productname + oVer].Add(update.UpdateName, "(Applicability=" + update.Applicability + ")(BuildNumber=" + update.Buildnumber + ")(UpdateInstallInfo=" + update.UpdateInstallInfo + ")(DetailPath=" + update.Detail + ")(ReleaseDate=" + update.ReleaseDate.ToString("MMMM dd, yyyy") + ")(Size=" + update.Size + ")(Comment=" + update.Comment + ")(UpdateID=" + update.UpdateID + ")(ProductName=" + Productname + ")");
                                        else
                                        {
                                            // From the first update whose build exceeds the
                                            // installed build, or that was installed in this
                                            // session, every later update is listed. An installed
                                            // build of 130 with catalog builds 120, 130, 140 and
                                            // 150 gives 140 and 150.
                                            if (InstalledBuildNumber[Productname + oVer] < GetBuildNumberwithoutDot(update.Buildnumber) || this.installviaus.Contains(update.UpdateID))
                                            {
                                                addnextAlso = true;
                                                odict[Productname + oVer].Add(update.UpdateName, "(Applicability=" + update.Applicability + ")(BuildNumber=" + update.Buildnumber + ")(UpdateInstallInfo=" + update.UpdateInstallInfo + ")(DetailPath=" + update.Detail + ")(ReleaseDate=" + update.ReleaseDate.ToString("MMMM dd, yyyy") + ")(Size=" + update.Size + ")(Comment=" + update.Comment + ")(UpdateID=" + update.UpdateID + ")(ProductName=" + Productname + ")");
                                            }
                                        }
                                    }
                                }
                                catch (Exception e)
                                {
                                    odict[Productname + oVer] = new Dictionary<string, string>();
                                }
                            }
                        }
                        break;
                    }
                }
            }
            // Hydraw sections are trimmed by build number instead of by install info.
            SortUpdates(ref odict, true,null,InstalledBuildNumber);
        }
        /// <summary>
        /// Sort Version
        /// </summary>
        /// <param name="listver"></param>
        /// <returns></returns>
        private List<string> sortversion(List<string> listver)
        {
            try
            {
                if (listver is null)
                {
                    return null;
                }
                // Versions are sorted as numbers, highest first, and written back into the same
                // list: 2019, 2021 and 2020.5 become 2021, 2020.5, 2019, and a value such as
                // 2021.0 comes back as 2021. If any value is not a number, the list is sorted as
                // text, highest first.
                List<double> listdver = new List<double>();
                foreach (string str in listver)
                {
                    listdver.Add(Convert.ToDouble(str));
                }
                listdver.Sort();
                listdver.Reverse();
                listver.Clear();
                foreach (double str in listdver)
                {
                    listver.Add(Convert.ToString(str));
                }
            }
            catch(Exception e)
            {
                listver.Sort();
                listver.Reverse();
            }
            return listver;
        }
        /// <summary>
        ///  Get Build Number Without DOt
        /// </summary>
        /// <param name="buildnumber"></param>
        /// <returns></returns>
        private double GetBuildNumberwithoutDot(string buildnumber)
        {
            if (!string.IsNullOrWhiteSpace(buildnumber))
            {
                // Every non-digit is removed before conversion, so 1.2.30 becomes 1230. Blank
                // input gives 0.
                Regex rgx = new Regex("[^0-9]");
                buildnumber = rgx.Replace(buildnumber, "");
                return Convert.ToDouble(buildnumber);
            }

            return 0;
        }
        /// <summary>
        /// To Laod Softwares on left hand side
        /// </summary>
        private void LoadSoftware(bool IsShowDownloaded)
        {
            // The left column is cleared first so a reload does not add duplicate buttons.
            spdownloadedsoftware.Children.Clear();
            List<string> DisplayProducts;
            // Installed mode shows only the products found on this machine; otherwise every
            // catalog product is offered.
            if (IsShowDownloaded)
            {
                DisplayProducts = new List<string>();
                foreach (string item in this.WELRITOProducts)
                {
                    DisplayProducts.Add(item.ToLowerInvariant());
                }
            }
            else
            {
                DisplayProducts = CreateAllProductList();
            }
            if (DisplayProducts.Count > 0)
            {
                // Products are ordered by their full display name and mapped back to their keys,
                // so every listed product must have a dictName entry.
                List<string> DisplayProductsfullname = new List<string>();
                Dictionary<string, string> temp = new Dictionary<string, string>();
                foreach (string item in DisplayProducts)
                {
                    DisplayProductsfullname.Add(this.dictName[item]);
                    temp[dictName[item]] = item;
                }
                DisplayProductsfullname.Sort();
                DisplayProducts = new List<string>();
                foreach (string item in DisplayProductsfullname)
                {
                    DisplayProducts.Add(temp[item]);
                }
            }
            // This application's own entry is removed, so it never gets a product button.
            List<string> DisplayProducts2 = DisplayProducts.ToList();
                //to remove appname
            DisplayProducts2.Remove(this.AppName.ToLowerInvariant());
            
            foreach (string updateid in DisplayProducts2)
            {
                Image img = new System.Windows.Controls.Image()
                {
                    Width = 32,
                    Height = 32
                };
                try
                {
                    // The icon is a resource keyed by the product name; a missing resource leaves
                    // the button without an icon.
                    img.Source = (System.Windows.Media.ImageSource)this.FindResource(updateid);
                }
                catch
                {

                }
                StackPanel sp = new StackPanel() { Orientation = System.Windows.Controls.Orientation.Horizontal };
                sp.Children.Add(img);
                // The button name, Btn plus the product key, is what btn_click, ClickProduct and
                // InitializeWindow use to find the product. The Tag holds the full name for the
                // hover popup.
                Button btn = new System.Windows.Controls.Button()
                {
                    Name = "Btn" + updateid,
                    Content = sp,
                    Width = 50,
                    Height = 48,
                    BorderThickness = new Thickness(0),
                    Margin = new Thickness(0, 7, 0, 0),
                    Tag = GetProductFullName(updateid),
                    Background = Brushes.Transparent,
                    BorderBrush=Brushes.Transparent
                };
                try
                {
                    btn.Style = (System.Windows.Style)FindResource("btnover");
                }
                catch
                {

                }
                btn.Click += btn_click;
                btn.MouseEnter += Butsoft_MouseEnter;
                btn.MouseLeave += Butsoft_MouseLeave;
                this.spdownloadedsoftware.Children.Add(btn);
            }
        }
        /// <summary>
        /// Set the state of the UpdateID in a particular stackpanel
        /// </summary>
        /// <param name="UpdateID"></param>
        /// <returns></returns>
        private StackPanel Getbuttonpanel(string UpdateID)
        {
            // A card is a Border named after the update ID holding four nested StackPanels of the
            // same name, as built in Loadupadtes, and the innermost one holds the Update, Install
            // or progress controls. Null means the card is not on screen, for example while
            // another product is shown.
            foreach (var child in this.spupdates.Children.OfType<Border>())
            {
                if (child.Name == UpdateID)
                {
                    if (child.Child is StackPanel)
                    {
                        StackPanel sp = child.Child as StackPanel;
                        if (sp.Name == UpdateID)
                        {
                            foreach (StackPanel child2 in sp.Children.OfType<StackPanel>())
                            {
                                if (child2.Name == UpdateID)
                                {
                                    foreach (StackPanel child3 in child2.Children.OfType<StackPanel>())
                                    {
                                        if (child3.Name == UpdateID)
                                        {
                                            foreach (StackPanel child4 in child3.Children.OfType<StackPanel>())
                                            {
                                                if (child4.Name == UpdateID)
                                                {
                                                    return child4;
                                                }
                                            }
                                        }
                                    }
                                }
                            }

                        }
                    }
                }
            }
            return null;
        }
        private StackPanel SettInstalledFailedPaneltext(string UpdateID,string settext)
        {
            // The failure text sits in two nested panels named installFailed inside the card, and
            // every TextBlock there gets the new text. The method returns null in every case.
            foreach (var child in this.spupdates.Children.OfType<Border>())
            {
                if (child.Name == UpdateID)
                {
                    if (child.Child is StackPanel)
                    {
                        StackPanel sp = child.Child as StackPanel;
                        if (sp.Name == UpdateID)
                        {
                            foreach (StackPanel child2 in sp.Children.OfType<StackPanel>())
                            {
                                if (child2.Name == UpdateID)
                                {
                                    foreach (StackPanel child3 in child2.Children.OfType<StackPanel>())
                                    {
                                        if (child3.Name == "installFailed")
                                        {
                                            foreach (StackPanel child4 in child3.Children.OfType<StackPanel>())
                                            {
                                                if (child4.Name == "installFailed")
                                                {
                                                    foreach (TextBlock child5 in child4.Children.OfType<TextBlock>())
                                                    {
                                                        child5.Text = settext;
                                                    }
                                                    
                                                }
                                            }
                                        }
                                    }
                                }
                            }

                        }
                    }
                }
            }
            return null;
        }
        private void SetProgressandCancelButton(string UpdateID,string detailpath, ref StackPanel sp,bool Isdownload)
        {
            // The bar built here becomes mainpb for a download or installpb for an install.
            // Setting them is what marks a download or install as running for Download_Update,
            // InsatllUpdate and FileReadyToInstall. Redrawing a card in the downloading or
            // installing state binds the new bar, so progress continues on the redrawn card.
            StackPanel sudsp = new System.Windows.Controls.StackPanel() { Orientation = System.Windows.Controls.Orientation.Vertical };
            TextBlock downloadingtext = new TextBlock() { FontSize = 13, Foreground = new SolidColorBrush(Color.FromRgb(170, 170, 170)) };
            ProgressBar pb;
            if(Isdownload)
            {
                pb = new System.Windows.Controls.ProgressBar
                {
                    Minimum = 0,
                    Maximum = 100,
                    Name = UpdateID,
                    Width = 119,
                    Height = 10,
                    Style = (Style)FindResource("ProgressBarStyle"),
                    Tag = detailpath,
                    VerticalAlignment = VerticalAlignment.Center,
                    Margin = new Thickness(0, 2, 0, 0)
                };
            }
            else
            {
                pb = new System.Windows.Controls.ProgressBar
                {
                    Minimum = 0,
                    Maximum = 100,
                    Name = UpdateID,
                    Width = 119,
                    Height = 10,
                    Style = (Style)FindResource("ProgressBarStyle"),
                    Foreground=new SolidColorBrush(Color.FromRgb(0,0,0)),
                    Tag = detailpath,
                    VerticalAlignment = VerticalAlignment.Center,
                    Margin = new Thickness(0, 2, 0, 0)
                };
            }
            sudsp.Children.Add(pb);
            sudsp.Children.Add(downloadingtext);
            Image cancelimg = new System.Windows.Controls.Image() { Source = (System.Windows.Media.ImageSource)FindResource("cancel") };
            StackPanel sqsp = new StackPanel() { Orientation = System.Windows.Controls.Orientation.Horizontal };
            sqsp.Children.Add(cancelimg);
            // The cancel button carries the update ID as its name and is wired to the handler that
            // matches the kind of progress shown.
            Button cancelbtn = new Button() { Name = UpdateID, Content = sqsp, Width = 15, Height = 15, Margin = new Thickness(6, 0, 0, 0), BorderThickness = new Thickness(0), VerticalAlignment = VerticalAlignment.Top };
            if (Isdownload)
            {
                downloadingtext.Text = "Downloading...";
                cancelbtn.Click += cancel_download;
                mainpb = pb;
            }
            else
            {
                cancelbtn.Click += cancel_install;
                downloadingtext.Text = "installing...";
                installpb = pb;
            }
            sp.Children.Add(sudsp);
            sp.Children.Add(cancelbtn);
        }
        /// <summary>
        /// To make the progressbar control to the main window
        /// </summary>
        private void SetCheckProgresbar()
        {
            // The right panel is replaced by a checking message and a bar starting at 5, which
            // InitializeWindow then advances through DoEvents.
            StackPanel sp = new StackPanel() { Margin = new Thickness(182, 300, 0, 0) };
            TextBlock downloadingtext = new TextBlock() { FontSize = 15, Text = "Checking for updates please wait...", HorizontalAlignment = HorizontalAlignment.Left, Margin = new Thickness(0, 0, 0, 10), FontWeight = FontWeights.DemiBold };
            chcekprogrssbar = new System.Windows.Controls.ProgressBar
            {
                Minimum = 0,
                Maximum = 100,
                Width = 400,
                Value = 5,
                Height = 32,
                HorizontalAlignment = HorizontalAlignment.Left,
                Style = (Style)FindResource("CheckProgressBarStyle")
            };
            sp.Children.Add(downloadingtext);
            sp.Children.Add(chcekprogrssbar);
            this.spupdates.Children.Clear();
            this.spupdates.Children.Add(sp);
            this.DoEvents(6, chcekprogrssbar);
        }
        /// <summary>
        /// Create a Button based on the inputs
        /// </summary>
        /// <param name="name"></param>
        /// <param name="detailpath"></param>
        /// <param name="updateID"></param>
        /// <param name="clr"></param>
        /// <returns></returns>
        public Button GetUpdateBtn(string name, string detailpath, string updateID, Color clr)
        {
            TextBlock updatetext = new TextBlock() { Text = name, FontSize = 15, VerticalAlignment = VerticalAlignment.Center, HorizontalAlignment = HorizontalAlignment.Right, Margin = new Thickness(0, 0, 0, 3), Foreground = new SolidColorBrush(Colors.White) };
            // The button's Name is the update ID, which every click and hover handler reads back
            // to find the update. The Tag holds the download or installer path, and the
            // DataContext the section heading. updateheading must already hold the ID, or the
            // lookup throws.
            Button updatebtn = new Button() { Content = updatetext, DataContext = updateheading[updateID], BorderThickness = new Thickness(0), Background = new SolidColorBrush(clr), Width = 140, Height = 32, Name = updateID, Tag = detailpath, HorizontalAlignment = HorizontalAlignment.Right };
            updatebtn.MouseEnter += Butupdate_MouseEnter;
            updatebtn.MouseLeave += Butupdate_MouseLeave;
            return updatebtn;
        }
        /// <summary>
        /// Load updates for a Product
        /// </summary>
        /// <param name="updatename"></param>
        /// <param name="detailpath"></param>
        /// <param name="updateID"></param>
        /// <param name="releasedate"></param>
        /// <param name="size"></param>
        /// <param name="imagename"></param>
        /// <param name="comment"></param>
        /// <param name="applacibility"></param>
        /// <param name="proname"></param>
        private void Loadupadtes(string updatename, string detailpath, string updateID, string releasedate, string size, string imagename, string comment, string applacibility,string proname,bool installed)
        {
            // The Border and the panels named after the update ID form the chain that
            // Getbuttonpanel walks. The two panels named installFailed form the chain that
            // SettInstalledFailedPaneltext walks, so renaming either breaks those lookups.
            Border border = new Border() { BorderBrush = new SolidColorBrush(Color.FromRgb(100, 100, 100)), Name = updateID, Height = 140, Width = 728, Margin = new Thickness(9, 0, 10, 10), BorderThickness = new Thickness(1, 1, 1, 1) };
            StackPanel toppanel = new StackPanel();
            toppanel = new StackPanel() { Orientation = System.Windows.Controls.Orientation.Horizontal, Name = updateID, Height = 140, Width = 730 ,Background=new SolidColorBrush(Color.FromRgb(229,229,229))};
            System.Windows.Controls.Image img = new System.Windows.Controls.Image() { Source = (System.Windows.Media.ImageSource)FindResource(proname), Width = 40, Height = 40, VerticalAlignment = VerticalAlignment.Top ,Stretch=Stretch.Fill,Margin= new Thickness(14, 14, 0, 0) };
            toppanel.Children.Add(img);
            StackPanel lowerpanel = new StackPanel() { Name = updateID, Margin = new Thickness(10, 10, 10, 10), Width = 652};
            StackPanel insidetitlepanel = new System.Windows.Controls.StackPanel() { Orientation = System.Windows.Controls.Orientation.Horizontal };
            TextBlock updatetit = new TextBlock() { Text = GetUpdateNameWithOutDash(updatename), FontSize = 14, FontWeight = FontWeights.DemiBold };
            insidetitlepanel.Children.Add(updatetit);
            // An update already present in the installed data but listed again shows a warning
            // icon, unless it was installed in this session.
            if (installed && updatestate[updateID] != "installSuccess")
            {
                System.Windows.Controls.Image img1 = new System.Windows.Controls.Image() { Source = (System.Windows.Media.ImageSource)FindResource("Exclamation"), ToolTip = "This update is already installed, but it needs to be reinstalled after installing the previous update(s).", Width = 15, Height = 15, Margin = new Thickness(7, 0, 0, 0) };
                insidetitlepanel.Children.Add(img1);
            }
            
            TextBlock releasedatexts = new TextBlock() { Text = "Release Date: " + releasedate, FontSize = 11 ,Margin = new Thickness(0, 5, 0, 0)};
            StackPanel insidetitlepanel2 = new System.Windows.Controls.StackPanel() { Name= "installFailed",Orientation = System.Windows.Controls.Orientation.Horizontal,Margin = new Thickness(0, 0, 0, 0) };
            TextBlock installfailed = new TextBlock() {Name= "installFailed" ,HorizontalAlignment=HorizontalAlignment.Right,Text ="", FontSize = 15,Foreground=new SolidColorBrush(Color.FromRgb(248, 22, 57)) };
            // updatestate must already hold the ID; showupdate sets it before calling here.
            if(updatestate[updateID] == "installFailed")
            {
                installfailed.Text = "Installation Failed";
            }
            insidetitlepanel2.Children.Add(installfailed);
            TextBlock sizetexts = new TextBlock() { Text ="Size: "+ size, FontSize = 11,Margin = new Thickness(0, 0, 0, 9) };
            StackPanel Releaseandsize = new System.Windows.Controls.StackPanel() { Orientation = System.Windows.Controls.Orientation.Horizontal ,Margin = new Thickness(0, 0, 0, 0),Width=511};
            Releaseandsize.Children.Add(sizetexts);
            StackPanel releaseanddownloadingcomp = new StackPanel() { Name = "installFailed", Orientation = System.Windows.Controls.Orientation.Horizontal, Margin = new Thickness(0, 0, 0, 0) };
            releaseanddownloadingcomp.Children.Add(Releaseandsize);
            releaseanddownloadingcomp.Children.Add(insidetitlepanel2);

            TextBlock applicabilityText = new TextBlock() { Text ="Applicability: "+ applacibility, FontSize = 11,Margin = new Thickness(0, 4, 0, 0) };
            lowerpanel.Children.Add(insidetitlepanel);
            lowerpanel.Children.Add(applicabilityText);
            lowerpanel.Children.Add(releasedatexts);
            lowerpanel.Children.Add(releaseanddownloadingcomp);
            // The release-notes link replaces the last segment of the detail path with ReadMe.pdf,
            // so a/b/Foo.exe gives a/b/ReadMe.pdf.
            List<string> detailsplit = detailpath.Split('/').ToList();
            detailsplit.RemoveAt(detailsplit.Count - 1);
            string readmelink = string.Join("/", detailsplit) + "/ReadMe.pdf";
            TextBlock readmetext = new TextBlock { FontSize = 13 };
            readmetext.Inlines.Add("Refer ");
            var hyperlink = new Hyperlink() { Tag = readmelink, TextDecorations = null, Foreground = new SolidColorBrush(Color.FromRgb(0, 0, 255)) };
            hyperlink.Inlines.Add("Release notes");
            hyperlink.Click += readme_click;
            hyperlink.MouseEnter += Butreadme_MouseEnter;
            hyperlink.MouseLeave += Butreadme_MouseLeave;
            readmetext.Inlines.Add(hyperlink);
            readmetext.Inlines.Add(" for more details.");
            TextBlock commenttext = new TextBlock() {  Text=comment};
            StackPanel commetandreadme = new StackPanel() { Width= 511};
            commetandreadme.Children.Add(commenttext);
            commetandreadme.Children.Add(readmetext);
            StackPanel btnpanel = new StackPanel() { Width = 140, Height = 32, Name = updateID, Orientation = Orientation.Horizontal ,HorizontalAlignment=HorizontalAlignment.Right};
            // The button row is rebuilt from the stored state, so a card redrawn after switching
            // products shows the same stage. Any other state, and a missing one, becomes update
            // with an Update button.
            if (updatestate.Keys.Contains(updateID))
            {
                if (updatestate[updateID] == "downloading")
                {
                    SetProgressandCancelButton(updateID,detailpath, ref btnpanel,true);
                }
                else if (updatestate[updateID] == "installing")
                {
                     SetProgressandCancelButton(updateID,"", ref btnpanel,false);
                }
                else if (updatestate[updateID] == "install")
                {
                    Button installbutton = GetUpdateBtn("Install", topath + "\\" + UpdateName[updateID] + ".exe", updateID, Color.FromRgb(46, 184, 123));
                    installbutton.Click += InsatllUpdate;
                    btnpanel.Children.Add(installbutton);
                }
                else if (updatestate[updateID] == "insatllwaiting")
                {
                    Button installbutton1 = GetUpdateBtn("Installing...", detailpath, updateID, Color.FromRgb(216, 169, 110));
                    installbutton1.Click += InsatllUpdate;
                    btnpanel.Children.Add(installbutton1);
                }
                else if (updatestate[updateID] == "installFailed")
                {
                    Button InstallFailedUpBtu = GetUpdateBtn("Install", topath + "\\" + UpdateName[updateID] + ".exe", updateID, Color.FromRgb(46, 184, 123));
                    InstallFailedUpBtu.Click += InsatllUpdate;
                    btnpanel.Children.Add(InstallFailedUpBtu);
                }
                else if(updatestate[updateID] == "waiting")
                {
                    Button btnwaiting = GetUpdateBtn("Downloading", detailpath, updateID, Color.FromRgb(216, 169, 110));
                    btnwaiting.Click += Download_Update;
                    btnpanel.Children.Add(btnwaiting);
                }
                else if (updatestate[updateID] == "installSuccess")
                {
                    TextBlock installsucess = new TextBlock() { Text = "Installed Successfully", FontSize = 15, Foreground = new SolidColorBrush(Color.FromRgb(54, 184, 130)) };
                    btnpanel.Children.Add(installsucess);
                }
                else
                {
                    updatestate[updateID] = "update";
                    Button btnupdate = GetUpdateBtn("Update", detailpath, updateID, Color.FromRgb(0, 118, 225));
                    btnupdate.Click += Download_Update;
                    btnpanel.Children.Add(btnupdate);
                }

            }
            else
            {
                updatestate[updateID] = "update";
                Button btnupdate = GetUpdateBtn("Update", detailpath, updateID, Color.FromRgb(0, 118, 225));
                btnupdate.Click += Download_Update;
                btnpanel.Children.Add(btnupdate);
            }
            StackPanel stp1 = new StackPanel() { Name = updateID , Orientation = System.Windows.Controls.Orientation.Horizontal,Width=651 };
            stp1.Children.Add(commetandreadme);
            stp1.Children.Add(btnpanel);
            lowerpanel.Children.Add(stp1);
            toppanel.Children.Add(lowerpanel);
            border.Child = toppanel;
            spupdates.Children.Add(border);
        }
        /// <summary>
        /// Remove Dash
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public string GetUpdateNameWithOutDash(string name)
        {
            // Dashes become spaces for display, so Foo-SP1 shows as Foo SP1. Blank input gives an
            // empty string.
            if (!string.IsNullOrWhiteSpace(name))
            {
                name = name.Replace("-", " ");
                return name;
            }
            return string.Empty;
        }
        /// <summary>
        /// To show updates on the right panel
        /// </summary>
        /// <param name="odict"></param>
        /// <param name="oproduct"></param>
        private void showupdate(Dictionary<string, Dictionary<string, string>> odict, string oproduct)
        {
            // upcounter is the total number of updates across all sections. It only shifts the
            // section headings when there are five or more.
            spupdates.Children.Clear();
            int upcounter = 0;
            foreach (KeyValuePair<string, Dictionary<string, string>> item1 in odict)
            {
                upcounter += item1.Value.Count();
            }
            foreach (KeyValuePair<string, Dictionary<string, string>> item in odict)
            {
                // For hlm products, each section's key digits decide the mode: 2021 or lower,
                // including no digits at all, uses build numbers, and anything higher uses install
                // info.
                if (oproduct.Contains("hlm"))
                {
                    int i = 0;
                    Int32.TryParse(Regex.Replace(item.Key.ToString(), "[^0-9]", ""), out i);
                    if (!(i > 2021))
                    {
                        this.checkfromhydrawList = true;
                    }
                    else
                    {
                        this.checkfromhydrawList = false;
                    }
                }
                // removedcounter counts, in catalog order, the leading updates installed in this
                // session that the installed data still confirms. It stops at the first update
                // that is not.
                int removedcounter = 0;
                if(item.Value.Count!=0)
                {
                foreach (KeyValuePair<string, string> item2 in item.Value)
                {
                    bool isinstall = false;
                    string[] data = Regex.Split(item2.Value.Substring(1, item2.Value.Length - 2), @"\)\((?=\w+=)");
                    Dictionary<string, string> updateinformation = data.Select(item1 => item1.Split(new[] { '=' }, 2)).ToDictionary(s => s[0], s => s[1]);
                    if (this.updatestate.Keys.Contains(updateinformation["UpdateID"])&&this.updatestate[updateinformation["UpdateID"]] == "installSuccess")
                    {
                        if (this.checkfromhydrawList)
                        {
                            if (this.installedupdateforHydrawproduct.Keys.Contains(item.Key))
                            {
                                if (this.installedupdateforHydrawproduct[item.Key] >= this.GetBuildNumberwithoutDot(updateinformation["BuildNumber"]))
                                {
                                    removedcounter += 1;
                                    continue;
                                }
                            }
                        }
                        else if (this.installedupdateforproduct.Keys.Contains(item.Key))
                        {
                            if (this.installedupdateforproduct[item.Key].Contains(updateinformation["UpdateInstallInfo"]))
                            {
                                removedcounter += 1;
                                continue;
                            }
                        }
                    }
                    break;
                }
                // It then becomes the number of cards, counted from the newest, that lie after the
                // first unconfirmed update. Five updates with two confirmed give 5 - 2 - 1 = 2, so
                // the two newest cards lose an installSuccess state below.
                removedcounter = item.Value.Count() - removedcounter - 1;
                // Cards are drawn in the reverse of catalog order.
                var items = from vp in item.Value.Reverse() select vp;
                TextBlock productname = new TextBlock() { Margin = new Thickness(17, 15, 0, 10), FontSize = 24, Text = this.GetProductFullName(item.Key), FontWeight = FontWeights.DemiBold };
                if(upcounter >= 5)
                {
                    productname.Margin = new Thickness(9, 15, 0, 10);
                }
                spupdates.Children.Add(productname);
                string nextshouldnt = string.Empty;
                int j3 = 0;
                    foreach (KeyValuePair<string, string> item2 in items)
                {
                    bool isinstall = false;
                    string[] data = Regex.Split(item2.Value.Substring(1, item2.Value.Length - 2), @"\)\((?=\w+=)");
                    Dictionary<string, string> updateinformation = data.Select(item1 => item1.Split(new[] { '=' }, 2)).ToDictionary(s => s[0], s => s[1]);
                        // For a product that is not installed, updates already downloaded are not
                        // shown at all.
                        if (!(this.WELRITOProducts.Contains(oproduct.ToLowerInvariant())))
                        {
                            if (System.IO.File.Exists(this.topath + "\\" + item2.Key + ".exe"))
                            {
                                continue;
                            }
                        }
                    // A downloaded installer puts a new update in the install state. An
                    // installSuccess state is kept only for cards from the first unconfirmed
                    // update on, and there only unless the installed data shows the update as not
                    // installed.
                    if (System.IO.File.Exists(this.topath + "\\" + item2.Key + ".exe"))
                    {
                            if (!this.updatestate.Keys.Contains(updateinformation["UpdateID"]))
                            {
                                this.updatestate[updateinformation["UpdateID"]] = "install";
                            }
                            else if (this.updatestate.Keys.Contains(updateinformation["UpdateID"])&&this.updatestate[updateinformation["UpdateID"]] == "installSuccess")
                            {
                            if (j3 < removedcounter)
                            {
                                this.updatestate[updateinformation["UpdateID"]] = "install";
                            }
                            else
                            {
                                if (this.checkfromhydrawList)
                                {
                                    if (this.installedupdateforHydrawproduct.Keys.Contains(item.Key))
                                    {
                                        if (this.installedupdateforHydrawproduct[item.Key] < this.GetBuildNumberwithoutDot(updateinformation["BuildNumber"]))
                                        {
                                            this.updatestate[updateinformation["UpdateID"]] = "install";
                                        }
                                    }
                                }
                                else if (this.installedupdateforproduct.Keys.Contains(item.Key))
                                {
                                    if (!this.installedupdateforproduct[item.Key].Contains(updateinformation["UpdateInstallInfo"]))
                                    {
                                        this.updatestate[updateinformation["UpdateID"]] = "install";
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // Without a downloaded installer, the card returns to update from install
                        // or installFailed, and from installSuccess on the same terms as above.
                        // Other states, such as downloading, are left alone.
                        if (!this.updatestate.Keys.Contains(updateinformation["UpdateID"]))
                        {
                            this.updatestate[updateinformation["UpdateID"]] = "update";
                        }
                        else if (this.updatestate[updateinformation["UpdateID"]] == "install")
                        {
                            this.updatestate[updateinformation["UpdateID"]] = "update";
                        }
                        else if(this.updatestate[updateinformation["UpdateID"]] == "installFailed")
                        {
                            this.updatestate[updateinformation["UpdateID"]] = "update";
                        }
                        else if( this.updatestate[updateinformation["UpdateID"]] == "installSuccess")
                        {
                            if (j3 < removedcounter)
                            {
                                this.updatestate[updateinformation["UpdateID"]] = "update";
                            }
                            else
                            {
                                if (this.checkfromhydrawList)
                                {
                                    if (this.installedupdateforHydrawproduct.Keys.Contains(item.Key))
                                    {
                                        if (this.installedupdateforHydrawproduct[item.Key] < this.GetBuildNumberwithoutDot(updateinformation["BuildNumber"]))
                                        {
                                            this.updatestate[updateinformation["UpdateID"]] = "update";
                                        }
                                    }
                                }
                                else if (this.installedupdateforproduct.Keys.Contains(item.Key))
                                {
                                    if (!this.installedupdateforproduct[item.Key].Contains(updateinformation["UpdateInstallInfo"]))
                                    {
                                        this.updatestate[updateinformation["UpdateID"]] = "update";
                                    }
                                }
                            }
                            
                        }
                    }
                    // These per-ID maps are filled once, on the first showing, and read later by
                    // the queue, download and install code. The heading text is how UpdatetheQueue
                    // finds the card's section.
                    if (!this.updateidforproduct.Keys.Contains(updateinformation["UpdateID"]))
                    {
                        this.updateidforproduct[updateinformation["UpdateID"]] = oproduct.ToLowerInvariant();
                    }
                    if (!this.updatepath.Keys.Contains(updateinformation["UpdateID"]))
                    {
                        this.updatepath.Add(updateinformation["UpdateID"], updateinformation["DetailPath"]);
                    }
                    if (!this.updateSize.Keys.Contains(updateinformation["UpdateID"]))
                    {
                        this.updateSize.Add(updateinformation["UpdateID"], updateinformation["Size"]);
                    }
                    if (!this.updateheading.Keys.Contains(updateinformation["UpdateID"]))
                    {
                        this.updateheading.Add(updateinformation["UpdateID"], productname.Text.Trim());
                    }
                    if (!this.UpdateName.Keys.Contains(updateinformation["UpdateID"]))
                    {
                        this.UpdateName.Add(updateinformation["UpdateID"], item2.Key);
                    }
                    if (!this.updateidwithproductversionforinstall.Keys.Contains(updateinformation["UpdateID"]))
                    {
                        this.updateidwithproductversionforinstall.Add(updateinformation["UpdateID"], item.Key);
                    }
                    
                    // Hydraw updates store their catalog build for IsInstalledUpdate. The
                    // exception is hlm versions above 2021, which, like other products, store
                    // their install info and check whether it is already installed.
                    if(GetProductFullName(oproduct).ToLowerInvariant().Contains("hydraw"))
                    {
                        if (item.Key.ToLowerInvariant().Contains("hlm"))
                        {
                            string mdtoolsoversion = new string(item.Key.ToArray().Where(char.IsDigit).ToArray());
                            int mdtoolsinstalledproductverion = 0;
                            try
                            {
                                mdtoolsinstalledproductverion = int.Parse(mdtoolsoversion);
                            }
                            catch
                            {

                            }
                            if(mdtoolsinstalledproductverion > 2021)
                            {
                                if (!this.SPorHotfixForOther.Keys.Contains(updateinformation["UpdateID"]))
                                {
                                    this.SPorHotfixForOther.Add(updateinformation["UpdateID"], updateinformation["UpdateInstallInfo"]);
                                }
                                isinstall = CheckUpdateAlreadyInstalled(item.Key, updateinformation["UpdateInstallInfo"]);
                            }
                            else
                            {
                                if (!this.buildnumberforhydraw.Keys.Contains(updateinformation["UpdateID"]))
                                {
                                    this.buildnumberforhydraw.Add(updateinformation["UpdateID"], updateinformation["BuildNumber"]);
                                }
                            }
                        }
                        else
                        {
                            if (!this.buildnumberforhydraw.Keys.Contains(updateinformation["UpdateID"]))
                            {
                                this.buildnumberforhydraw.Add(updateinformation["UpdateID"], updateinformation["BuildNumber"]);
                            }
                        }
                    }
                    else
                    {
                        if (!this.SPorHotfixForOther.Keys.Contains(updateinformation["UpdateID"]))
                        {
                            this.SPorHotfixForOther.Add(updateinformation["UpdateID"], updateinformation["UpdateInstallInfo"]);
                        }
                        isinstall = CheckUpdateAlreadyInstalled(item.Key, updateinformation["UpdateInstallInfo"]);
                    }
                    // The card is drawn with the state settled above and the installed flag that
                    // decides its warning icon.
                    Loadupadtes(item2.Key, updateinformation["DetailPath"], updateinformation["UpdateID"], updateinformation["ReleaseDate"], updateinformation["Size"], updateinformation["Size"], updateinformation["Comment"], updateinformation["Applicability"], updateinformation["ProductName"],isinstall);
                    j3++;

                }
                }
            }
            // When no section produced a heading, the panel states that the product has no
            // updates.
            if (spupdates.Children.Count==0)
            {
                TextBlock tb = new TextBlock() { FontSize = 24, Text = "No updates are available for "+this.GetProductFullName(oproduct), HorizontalAlignment = HorizontalAlignment.Center, Margin = new Thickness(0, 300, 0, 0) };
                spupdates.Children.Add(tb);
            }

        }
        private bool CheckUpdateAlreadyInstalled(string productname,string updateinstallinfo)
        {
            // The section key is matched against lowercased installed keys. An install info counts
            // as installed when the first item of any entry equals it.
            foreach (KeyValuePair<string, List<string[]>> keyValuePair in this.WELRITOProductUpdates)
            {
                if (keyValuePair.Key.ToLowerInvariant() == productname)
                {
                    foreach (var str in keyValuePair.Value)
                    {
                        if (str[0] == updateinstallinfo)
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// Change background image of readme click
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void Butreadme_MouseEnter(object sender, System.Windows.Input.MouseEventArgs e)
        {
            Mouse.OverrideCursor = Cursors.Hand;
        }
        public void Butreadme_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
        {
            Mouse.OverrideCursor = Cursors.Arrow;
        }
        /// <summary>
        /// Change background image of Install for mouse hover
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void Butupdate_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
        {
            // The colour restored on leave follows the state: the Update colour for update, the
            // waiting colour for waiting and insatllwaiting, and the Install colour for every
            // other state.
            if (updatestate[(sender as Button).Name] == "update")
            {
                (sender as Button).Background = new SolidColorBrush(Color.FromRgb(0, 118, 225));
            }
            else if(updatestate[(sender as Button).Name] == "waiting"|| updatestate[(sender as Button).Name] == "insatllwaiting")
            {
                (sender as Button).Background = new SolidColorBrush(Color.FromRgb(216, 169, 110));
            }
            else
            {
                (sender as Button).Background = new SolidColorBrush(Color.FromRgb(46, 184, 123));
            }
        }
        public void Butupdate_MouseEnter(object sender, System.Windows.Input.MouseEventArgs e)
        {
            // The hover style is chosen by the same states as in the leave handler.
            if (updatestate[(sender as Button).Name] == "update")
            {
                (sender as Button).Style = (System.Windows.Style)FindResource("updateBtnhover");
            }
            else if (updatestate[(sender as Button).Name] == "waiting" || updatestate[(sender as Button).Name] == "insatllwaiting")
            {
                (sender as Button).Style = (System.Windows.Style)FindResource("downlodingBtnhover");
            }
            else
            {
                (sender as Button).Style = (System.Windows.Style)FindResource("InstallBtnhover");
            }
        }
        /// <summary>
        /// Show the product name next to the product button
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void Butsoft_MouseEnter(object sender, System.Windows.Input.MouseEventArgs e)
        {
            // The popup shows the full name from the Tag, placed to the right of the button and
            // sized to the text's measured width plus 10.
            string tooltiptext = (sender as Button).Tag.ToString();
            popup_uc.PlacementTarget = sender as Button;
           
            popup_uc.Placement = PlacementMode.Right;
            Size sizeString = MeasureString(tooltiptext);
            popup_uc.Width = sizeString.Width+10; 
            popup_uc.IsOpen = true;
            this.Header.popuptext.Text = tooltiptext;
            
        }
        public void Butsoft_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
        {
            popup_uc.Visibility = Visibility.Collapsed;
            popup_uc.IsOpen = false;
        }
        private Size MeasureString(string candidate)
        {
            // Width and height come from the text laid out in Segoe UI at size 15, the size the
            // popup width is based on.
            var formattedText = new FormattedText(candidate, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, new Typeface(new FontFamily("Segoe UI"), FontStyles.Normal, FontWeights.Normal, FontStretches.Normal), 15d, Brushes.Black,new NumberSubstitution(), TextFormattingMode.Ideal);

            return new Size(formattedText.Width, formattedText.Height);
        }
        /// <summary>
        /// To Close All the Windows
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Every close request is cancelled here, so the window does not close through this
            // path. A close from code is recognised by finding Window.Close on the call stack, and
            // it is left cancelled with nothing further done.
            e.Cancel = true;
            bool isComingFromClose = new System.Diagnostics.StackTrace().GetFrames().FirstOrDefault(x => x.GetMethod() == typeof(System.Windows.Window).GetMethod("Close")) != null; ;
            if (!wasShoutdown)
            {
                // A user close during normal running hides the window. The session install list is
                // cleared, the current product is redrawn so updates installed in this session
                // drop out, the position is saved for blank-window mode, and notification mode is
                // turned on and saved.
                if (!isComingFromClose)
                {
                    this.installviaus = new List<string>();
                    if (!string.IsNullOrWhiteSpace(whichproductclicked))
                    {
                        foreach (Button btn in spdownloadedsoftware.Children.OfType<Button>())
                        {
                            if (btn.Name == ("Btn" + whichproductclicked))
                            {
                                PerformClick(this.ProductButtonClicked);
                                break;
                            }
                        }
                    }
                    Properties.Settings.Default.WindowPosition = new System.Drawing.Point((int)Left, (int)Top);
                    Properties.Settings.Default.Save();
                    Hide();
                    outility = new utility();
                    outility.IsNotification = true;
                    outility.SaveConfigFile("");
                }
            }
        }
        /// <summary>
        /// To Make the Mouse Hand symboel
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void btnSetting_MouseEnter(object sender, System.Windows.Input.MouseEventArgs e)
        {
            Mouse.OverrideCursor = Cursors.Hand;
        }

        public void btnSetting_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
        {
            Mouse.OverrideCursor = Cursors.Arrow;
        }
        #region Run as administartor
        /// <summary>
        /// Check whether the access code is Admin or Not
        /// </summary>
        /// <returns></returns>
        private bool IsAdmin()
        {
            // The check looks at the current process token, so an unelevated process run by an
            // administrator account is not in the role.
            WindowsIdentity identity = WindowsIdentity.GetCurrent();
            WindowsPrincipal principal = new WindowsPrincipal(identity);
            return principal.IsInRole(WindowsBuiltInRole.Administrator);
        }
        /// <summary>
        /// Perform a restart as administrator
        /// </summary>
        /// <param name="whichproductclicked"></param>
        /// <param name="whichupdateclicked"></param>
        internal static void RestartElevated(string whichproductclicked,string whichupdateclicked)
        {
            // The pending product and update are saved before the new process starts, so its
            // InitializeWindow can replay them. The new instance is started from the application
            // folder with the runas verb, and this process then ends itself. If elevation is
            // refused, the Win32Exception clears the pending values again.
            Properties.Settings.Default.ActionPending = true;
            Properties.Settings.Default.whichProdcutClickFromsettings = whichproductclicked;
            Properties.Settings.Default.whichUpdateClickFromsettings = whichupdateclicked;
            Properties.Settings.Default.Save();
            ProcessStartInfo psi = new ProcessStartInfo();
            psi.UseShellExecute = true;
            psi.WorkingDirectory = Environment.CurrentDirectory;
            string exeName = Path.Combine(new string[] { AppDomain.CurrentDomain.BaseDirectory + "WELRITO Desktop App Update Manager.exe" });
            psi.FileName = exeName;
            psi.Verb = "runas";
            psi.WindowStyle = ProcessWindowStyle.Normal;
            try
            {
                Process starttask = Process.Start(psi);
                var handle = starttask.MainWindowHandle;
                SwitchToThisWindow(handle, true);
                Process.GetCurrentProcess().Kill();
            }
            catch(System.ComponentModel.Win32Exception e)
            {
                Properties.Settings.Default.ActionPending = false;
                Properties.Settings.Default.whichProdcutClickFromsettings = "";
                Properties.Settings.Default.whichUpdateClickFromsettings = "";
                Properties.Settings.Default.Save();
            }
        }
        /// <summary>
        /// SwitchToThisWindow from User32 brings the new instance's window forward.
        /// </summary>
        [DllImport("User32.dll", SetLastError = true)]
        private static extern void SwitchToThisWindow(IntPtr hWnd, bool fAltTab);
        #endregion
        /// <summary>
        /// Method to really install the update found in the System
        /// </summary>
        /// <param name="updateid"></param>
        public void DeployApplications(string updateid)
        {
            string updatefolder = "";
            if (System.IO.File.Exists(topath + "\\" + UpdateName[updateid] + ".exe"))
            {
                #region file Extraction
                // The downloaded .exe is opened as a zip archive, and a folder named after the
                // update under C:\WELRITO is removed before the archive is extracted there. The
                // archive is therefore expected to hold a folder with the update's name.
                try
                {
                    this.Installworker.ReportProgress(20);
                    using (ZipArchive archive = ZipFile.Open(Path.Combine(topath, UpdateName[updateid] + ".exe"), ZipArchiveMode.Read))
                    {
                        foreach (ZipArchiveEntry entry in archive.Entries)
                        {
                            // The delete inside the entry loop runs at most once, because the
                            // folder no longer exists afterwards. It keeps the extraction from
                            // running into files left by an earlier run.
                            if (Directory.Exists(Path.Combine(@"C:\WELRITO", UpdateName[updateid])))
                            {
                                Installworker.ReportProgress(25);
                                Directory.Delete(Path.Combine(@"C:\WELRITO", UpdateName[updateid]), true);
                                Installworker.ReportProgress(30);
                            }
                        }
                    }
                    ZipFile.ExtractToDirectory(Path.Combine(topath, UpdateName[updateid] + ".exe"), "C:\\WELRITO");
                    updatefolder = Path.Combine(@"C:\WELRITO", UpdateName[updateid]);
                    Installworker.ReportProgress(35);
                }
                catch (UnauthorizedAccessException)
                {
                    // Without rights to C:\WELRITO, the same delete and extraction are done inside
                    // topath.
                    Installworker.ReportProgress(25);
                    using (ZipArchive archive = ZipFile.Open(Path.Combine(topath, UpdateName[updateid] + ".exe"), ZipArchiveMode.Read))
                    {
                        foreach (ZipArchiveEntry entry in archive.Entries)
                        {
                            if (Directory.Exists(Path.Combine(topath, UpdateName[updateid])))
                            {
                                this.Installworker.ReportProgress(30);
                                Directory.Delete(Path.Combine(topath, UpdateName[updateid]), true);
                                this.Installworker.ReportProgress(35);
                            }
                        }
                    }
                    ZipFile.ExtractToDirectory(Path.Combine(topath, UpdateName[updateid] + ".exe"), topath);
                    updatefolder = Path.Combine(topath, UpdateName[updateid]);
                    this.Installworker.ReportProgress(40);
                }
                catch(Exception e)
                {
                    // Any other extraction error returns with no new installer process started.
                    // The completion handler then finds no running process and reports a failure.
                    return;
                }
                #endregion
            }
                
            try
            {
                this.oProcess = new Process();
                ProcessStartInfo ps = new ProcessStartInfo();
                    ps.WindowStyle = ProcessWindowStyle.Hidden;
                // The first .msp or .exe found in the extracted folder is run: a patch through
                // msiexec /p with a basic interface, or an executable with the silent argument.
                // The window is hidden, and runas is requested when this process is not elevated.
                string[] files = Directory.GetFiles(updatefolder);
                foreach (string file in files)
                {
                    string extention = Path.GetExtension(Path.Combine(updatefolder, file));
                    if (extention == ".msp")
                    {
                        Installworker.ReportProgress(45);
                        ps.FileName = "msiexec.exe";
                        ps.Arguments = "/p \"" + Path.Combine(updatefolder, file) + "\" /qb";
                        break;
                    }
                    else if (extention == ".exe")
                    {
                        Installworker.ReportProgress(45);
                        ps.FileName = Path.Combine(updatefolder, file);
                        ps.Arguments = "silent";
                        break;
                    }
                }
                    if (!IsAdmin())
                        ps.Verb = "runas";
                    this.oProcess.StartInfo = ps;
                    this.oProcess.EnableRaisingEvents = true;
                    // Start returns at once. oProcess is what Installworker_RunWorkerCompleted
                    // waits on and what cancel_install kills; a failed start is ignored here and
                    // surfaces as a failure in that handler.
                    this.oProcess.Start();
                Installworker.ReportProgress(50);
            }
            catch(Exception e)
            {

            }
        }

    }
}
