/*
 * Loads an application's settings from an XML file into a nested serializable class, exposes each
 * setting through a forwarding property, and writes them back on request. The constructor
 * deserializes once; later gets and sets only touch the in-memory VestConfig instance until
 * SaveConfigFile serializes it whole. The file location is resolved on each access. A machine-wide
 * folder is used when its config file can be opened; otherwise a per-user folder is created and
 * seeded, either by copying the machine-wide file or by writing a built-in default.
 */
using System;
using System.IO;
using LanleRix;
namespace LanleRix
{
    // utility class
    public class utility
    {
        // Private Instance Variables from VestConfig
        VestConfig VestConfiguration;
        /// <summary>
        /// Reading eagerly here means constructing the class already touches the file system
        /// through LocalSettingsPath. It may create the per-user folder and config file.
        /// </summary>
        public utility()
        {
            // Read Config from XML File
            ReaConfig();
        }
        /// <summary>
        /// These properties forward to VestConfiguration without checks. ReaConfig assigns a fresh
        /// VestConfig before anything in it can throw, so the field is non-null once the
        /// constructor returns.
        /// </summary>
        public int UpdateCheckDuration { get { return VestConfiguration.UpdateCheckDuration; } set { VestConfiguration.UpdateCheckDuration = value; } }
        public string UpdateSavePath { get { return VestConfiguration.UpdateSavePath; } set { VestConfiguration.UpdateSavePath = value; } }
        public bool IsNotification { get { return VestConfiguration.IsNotification; } set { VestConfiguration.IsNotification = value; } }
        public string AuthUserName { get { return VestConfiguration.AuthUserName; } set { VestConfiguration.AuthUserName = value; } }
        public string AuthPassword { get { return VestConfiguration.AuthPassword; } set { VestConfiguration.AuthPassword = value; } }
        public string ProxyAddress { get { return VestConfiguration.ProxyAddress; } set { VestConfiguration.ProxyAddress = value; } }
        public string ProxyPort { get { return VestConfiguration.ProxyPort; } set { VestConfiguration.ProxyPort = value; } }
        public bool IsEnableAuth { get { return VestConfiguration.IsEnableAuth; } set { VestConfiguration.IsEnableAuth = value; } }
        public bool IsUseProxy { get { return VestConfiguration.IsUseProxy; } set { VestConfiguration.IsUseProxy = value; } }
        public DateTime LastUpdateCheck
        {
            // The date is stored as text, so the getter turns missing or unparsable text into
            // DateTime.MinValue instead of throwing. A fresh VestConfig has a null string, so a
            // first run reads as MinValue.
            get
            {
                if (!string.IsNullOrWhiteSpace(VestConfiguration.LastUpdateCheck))
                {
                    try
                    {
                        // Convert.ToDateTime parses with the current culture, matching the
                        // culture-dependent ToString in the setter. Text written under one culture
                        // may fail to parse under another and then falls to the catch.
                        return Convert.ToDateTime(VestConfiguration.LastUpdateCheck);
                    }
                    catch
                    {
                        return DateTime.MinValue;
                    }
                }
                else
                {
                    return DateTime.MinValue;
                }
            }
            // The DateTime is stored through its default ToString, which depends on the current
            // culture, so the getter can only parse it back reliably under the same culture.
            set { VestConfiguration.LastUpdateCheck = value.ToString(); }
        }
        public bool ShowInstalledSoftware { get { return VestConfiguration.ShowInstalledSoftware; } set { VestConfiguration.ShowInstalledSoftware = value; } }
        public bool IsCheckUpdate { get { return VestConfiguration.IsCheckUpdate; } set { VestConfiguration.IsCheckUpdate = value; } }
        public bool IsNotifyAboutNewUpdate { get { return VestConfiguration.IsNotifyAboutNewUpdate; } set { VestConfiguration.IsNotifyAboutNewUpdate = value; } }
        public bool IsInstallUpdateAuto { get { return VestConfiguration.IsInstallUpdateAuto; } set { VestConfiguration.IsInstallUpdateAuto = value; } }
        public string GlobalSettingsPath
        {
            get
            {
                // The result is the common application data folder followed by the company and
                // product subfolders. No trailing separator is added, so callers append "\\" and
                // the file name.
                return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\" + "VEST".Trim() + "\\" + "VEST Desktop App Update Manager".Trim();
            }
        }
        public string LocalSettingsPath
        {
            get
            {
                // Global Settings Path
                var commonPath = GlobalSettingsPath;

                // Check if Configration file oresent in Global Settings Path?
                try
                {
                    // Opening a reader only checks that the machine-wide config exists and is
                    // readable. Any failure, such as a missing file, folder or access right, sends
                    // control to the per-user fallback below.
                    var config = new StreamReader(commonPath + "\\" + "VESTConfig.xml".Trim());
                    config.Close();
                    config.Dispose();
                    config = null;
                    return GlobalSettingsPath;
                }
                catch (Exception)
                {
                    // File Exception means File is not present in GLobal Settings Path
                    var localPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\" + "VEST".Trim() + "\\" + "VEST Desktop App Update Manager".Trim();
                    // Create User Folder if it doesn't exists
                    if (!Directory.Exists(localPath))
                    {
                        Directory.CreateDirectory(localPath);
                    }
                    // Copy default config file to user folder (if present in Gloabal setings path), else write the built-in default
                    if (!CopyFileToLocal("VESTConfig.xml".Trim(), localPath, commonPath))
                    {
                        // This is reached only when CopyFileToLocal reports no local copy and no
                        // successful copy from the common folder. The embedded resource text then
                        // becomes the per-user config.
                        File.WriteAllText(localPath + "\\" + "VESTConfig.xml".Trim(), Properties.Resources.VESTConfig);
                    }
                    // Every call in this fallback repeats the directory check and the copy
                    // attempt. Once a local file exists, CopyFileToLocal returns true and nothing
                    // is overwritten.
                    return localPath;
                }
            }
        }
        // this functions copies specified file to userfolder if not present in user folder
        private bool CopyFileToLocal(string FileName, string LocalPath, string CommonPath)
        {
            try
            {
                // True means a local copy is now present, either found already or copied in. If
                // neither file exists, or an IO error occurs, control falls through to the final
                // false.
                if (!File.Exists(LocalPath + "\\" + FileName))
                {
                    if (File.Exists(CommonPath + "\\" + FileName))
                    {
                        File.Copy(CommonPath + "\\" + FileName, LocalPath + "\\" + FileName);
                        return true;
                    }
                }
                else
                {
                    return true;
                }
            }
            catch (Exception)
            {
            }
            // The empty catch above also makes copy errors return false, so the caller writes the
            // built-in default in that case too.
            return false;
        }
        private string ConfigFile
        {
            get
            {
                // Each read of this property re-runs LocalSettingsPath, with its probe and
                // possible folder creation, so ReaConfig and SaveConfigFile may both trigger it.
                return LocalSettingsPath + "\\" + "VESTConfig.xml".Trim();
            }
        }
        /// <summary>
        /// Read Configuration from saved config file
        /// </summary>
        void ReaConfig()
        {
            // The outer try covers a missing or unopenable file. When the StreamReader constructor
            // throws, VestConfiguration keeps the default assigned just before.
            try
            {
                // declare new instance of VestConfig
                VestConfiguration = new VestConfig();
                // declare new XMLSerializer object to de-serialize Configuration from Config XML file
                System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(VestConfig));
                StreamReader reader;
                // Declare XML File Path
                var PPath = ConfigFile.Trim();
                // Create new fileStram to read XML file from PPath
                reader = new StreamReader(PPath);
                // If the XML is malformed or does not match VestConfig, the settings fall back to
                // defaults rather than keeping a partly filled object.
                try
                {
                    // de-serialize Configuration from Config XML file
                    VestConfiguration = (VestConfig)serializer.Deserialize(reader);
                    reader.Close();
                }
                catch (Exception)
                {
                    reader.Close();
                    // Create Default VestConfig
                    VestConfiguration = new VestConfig();
                }
                serializer = null;
                reader = null;
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Save configuration to Configuration XML File
        /// </summary>
        public bool SaveConfigFile(string UserSpecifiedPath = "")
        {
            // The whole file is rewritten from VestConfiguration. Any IO or serialization error is
            // reported to the caller by returning false.
            try
            {
                // Create Filestream variable to save config
                StreamWriter writer;
                // select path to save config
                var sPath = string.IsNullOrWhiteSpace(UserSpecifiedPath) ? ConfigFile.Trim() : UserSpecifiedPath.Trim();
                // create file writer
                writer = new StreamWriter(sPath);
                // Create XMLSerializer to serialize config to XML file
                System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(VestConfig));
                // serialize current configuration to XML File
                serializer.Serialize(writer, VestConfiguration);
                // Closing the writer flushes the serialized XML to disk; until then the file may
                // be incomplete.
                writer.Close();
                // Release resources
                serializer = null;
                writer = null;
                return true;
            }
            catch (Exception)
            {
                // Returning false covers a bad UserSpecifiedPath, a locked file and serializer
                // errors alike, so callers cannot tell them apart.
                return false;
            }
        }
        // Class to serialize / deserialize configuration to/from XML file
        public class VestConfig
        {
            string mvarLastUpdateCheck;
            /// <summary>
            /// Defaults used when no file is read: zero duration, empty strings for paths,
            /// credentials and proxy, false for every bool, and a null LastUpdateCheck.
            /// </summary>
            private int mvarupdatecheckduration = 0;
            public int UpdateCheckDuration { get { return mvarupdatecheckduration; } set { mvarupdatecheckduration = value; } }
            private string mvarupdatesavepath = "";
            public string UpdateSavePath { get { return mvarupdatesavepath; } set { mvarupdatesavepath = value; } }
            bool mvarIsNotification;
            public bool IsNotification { get { return mvarIsNotification; } set { mvarIsNotification = value; } }
            private string mvarauthusername = "";
            public string AuthUserName { get { return mvarauthusername; } set { mvarauthusername = value; } }
            private string mvarauthpassword = "";
            public string AuthPassword { get { return mvarauthpassword; } set { mvarauthpassword = value; } }
            private string mvarproxyaddress = "";
            public string ProxyAddress { get { return mvarproxyaddress; } set { mvarproxyaddress = value; } }
            private string mvarproxyport = "";
            public string ProxyPort { get { return mvarproxyport; } set { mvarproxyport = value; } }
            bool mvarisuseproxy;
            /// <summary>
            /// Each property reads its own field even though the fields are declared in a different
            /// order. XmlSerializer maps elements by public property name, so field names and order
            /// do not matter.
            /// </summary>
            public bool IsEnableAuth { get { return mvarisenableauth; } set { mvarisenableauth = value; } }
            bool mvarisenableauth;
            public bool IsUseProxy { get { return mvarisuseproxy; } set { mvarisuseproxy = value; } }
            bool mvarShowInstalledSoftware;
            public bool ShowInstalledSoftware { get { return mvarShowInstalledSoftware; } set { mvarShowInstalledSoftware = value; } }
            bool mvarIsCheckUpdate;
            public bool IsCheckUpdate { get { return mvarIsCheckUpdate; } set { mvarIsCheckUpdate = value; } }
            bool mvarIsNotifyAboutNewUpdate;
            public bool IsNotifyAboutNewUpdate { get { return mvarIsNotifyAboutNewUpdate; } set { mvarIsNotifyAboutNewUpdate = value; } }
            bool mvarIsInstallUpdateAuto;
            public bool IsInstallUpdateAuto { get { return mvarIsInstallUpdateAuto; } set { mvarIsInstallUpdateAuto = value; } }
            /// <summary>
            /// Kept as a string so the XML holds exactly what the outer class's setter wrote.
            /// Parsing is left to utility.LastUpdateCheck.
            /// </summary>
            public string LastUpdateCheck { get { return mvarLastUpdateCheck; } set { mvarLastUpdateCheck = value; } }
        }
    }
    /// <summary>
    /// These constants hold the same company, file and product names that the utility class spells
    /// out as literals when building its paths.
    /// </summary>
    internal static class Mutility
    {
        public const string CompName = "VEST";
        public const string ConfigName = "VESTConfig.xml";
        public const string CProductName = "VEST Desktop App Update Manager";
    }
}
