/*
 * Backs a WPF settings dialog for update-check, download-folder and proxy options that are held in
 * a utility object. Window_Loaded creates that object and copies its values into the controls. If
 * the stored download folder is blank or missing, it puts in a per-user default and writes the
 * config at once. The checkbox and radio handlers grey out and disable dependent controls, and
 * several are triggered by setting IsChecked in code, so the order of assignments in Window_Loaded
 * decides which handlers run. OK validates the fields, copies them into a fresh utility and saves
 * it, closing the dialog only on success.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;
using LanleRix;
using System.IO;
using Microsoft.Win32;
using Forms = System.Windows.Forms;
namespace DalriRio
{
    /// <summary>
    /// Interaction logic for Settings.xaml
    /// </summary>
    public partial class Settings : Window
    {
        public Settings()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Holds the settings that are read and written through utility, and stays null until
        /// Window_Loaded creates it. chkcheckforupdate_Checked and chkIsDownloadUpdatesAuto_Checked
        /// read it, so they depend on it having been created first. SaveSettings replaces it with a
        /// new instance before saving.
        /// </summary>
        private utility outility = null;

        /// <summary>
        /// Runs once the window's native handle exists, and that is the point at which
        /// IconHelper.RemoveIcon receives this window.
        /// </summary>
        protected override void OnSourceInitialized(EventArgs e)
        {
            IconHelper.RemoveIcon(this);
        }
        /// <summary>
        /// Copies the stored settings into the controls. outility must be set before any IsChecked
        /// assignment below, because the handlers those assignments trigger read it.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            if (outility == null)
            {
                outility = new utility();
            }
            chkshowinstallsoft.IsChecked = outility.ShowInstalledSoftware;
            if (outility.IsCheckUpdate)
            {
                chkcheckforupdate.IsChecked = true;
            }
            else
            {
                // IsChecked starts false, so assigning false alone raises no event. Going through
                // true first raises Checked and then Unchecked, so the enabling handler runs
                // before the disabling one. With the handlers in this class, textdays is filled
                // from the stored duration before being disabled.
                chkcheckforupdate.IsChecked = true;
                chkcheckforupdate.IsChecked = false;
            }

            // A blank folder or one that no longer exists is replaced with the default download
            // folder. The config is saved right away, so this change persists even if the dialog
            // is later cancelled.
            if (!string.IsNullOrWhiteSpace(outility.UpdateSavePath))
            {
                if (Directory.Exists(outility.UpdateSavePath))
                {
                    textdownloadpath.Text = outility.UpdateSavePath;
                }
                else
                {
                    outility.UpdateSavePath = getDownloadFolderPath();
                    textdownloadpath.Text = getDownloadFolderPath();
                    outility.SaveConfigFile("");
                }
            }
            else
            {
                outility.UpdateSavePath = getDownloadFolderPath();
                textdownloadpath.Text = getDownloadFolderPath();
                outility.SaveConfigFile("");
            }
            // Proxy and credential values are shown whatever the on/off flags say, so they are
            // already in place if the user switches those options on.
            textAddress.Text = outility.ProxyAddress;
            textPort.Text = outility.ProxyPort;
            textUserName.Text = outility.AuthUserName;
            textPassword.Password = outility.AuthPassword;
            // Checking a radio raises its Checked handler, which runs SetProxyControl and so
            // re-syncs the auth checkbox. The auth checkbox is set after this so that its final
            // state is the one that stays.
            if (outility.IsUseProxy)
            {
                rbtnUseProxy.IsChecked = true;
            }
            else
            {
                rbtnAutoDetect.IsChecked = true;
            }
            // Auth appears checked only when the proxy is also on, so stored auth combined with
            // automatic detection shows unchecked. The true-then-false step here works the same
            // way as for chkcheckforupdate.
            if (outility.IsEnableAuth && outility.IsUseProxy)
            {
                chkEnableAuth.IsChecked = true;
            }
            else
            {
                chkEnableAuth.IsChecked = true;
                chkEnableAuth.IsChecked = false;
            }

        }
        /// <summary>
        /// On Unix this returns HOME. Elsewhere it joins HOMEDRIVE and HOMEPATH, so C: and
        /// \Users\name give C:\Users\name.
        /// </summary>
        private string getHomePath()
        {
            if (Environment.OSVersion.Platform == PlatformID.Unix)
                return Environment.GetEnvironmentVariable("HOME");
            else
                return Environment.ExpandEnvironmentVariables("%HOMEDRIVE%%HOMEPATH%");
        }
        /// <summary>
        /// On Unix this appends Downloads to the home path. Otherwise it reads the named value from
        /// the current user's Explorer Shell Folders registry key. A missing key returns null,
        /// which Convert.ToString turns into an empty string, and a missing value returns the
        /// String.Empty default, so callers can receive an empty path.
        /// </summary>
        private string getDownloadFolderPath()
        {

            if (Environment.OSVersion.Platform == PlatformID.Unix)
            {
                return System.IO.Path.Combine(getHomePath(), "Downloads");
            }
            else
                return Convert.ToString(Registry.GetValue("HKEY_CURRENT_USER\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", "{374DE290-123F-4565-9164-39C4925E467B}", String.Empty));
        }
        /// <summary>
        /// Grey text and light grey boxes mark the proxy fields as unavailable when automatic
        /// detection is chosen. rbtnUseProxy_Checked applies black on white to enable them again.
        /// </summary>
        private void rbtnAutoDetect_Checked(object sender, RoutedEventArgs e)
        {
            if (rbtnAutoDetect.IsChecked == true)
            {
                SolidColorBrush blktxt = new SolidColorBrush(Color.FromRgb(100, 100, 100));
                SolidColorBrush txtboxblk = new SolidColorBrush(Color.FromRgb(216, 216, 216));
                SetProxyControl(false, blktxt, txtboxblk);
            }
        }
        private void rbtnUseProxy_Checked(object sender, RoutedEventArgs e)
        {
            if (rbtnUseProxy.IsChecked == true)
            {
                SolidColorBrush blktxt = new SolidColorBrush(Color.FromRgb(0, 0, 0));
                SolidColorBrush txtboxblk = new SolidColorBrush(Color.FromRgb(255, 255, 255));
                SetProxyControl(true, blktxt, txtboxblk);
            }
        }
        /// <summary>
        /// Applies the same enabled flag and brushes to all proxy labels and boxes and to the auth
        /// checkbox.
        /// </summary>
        private void SetProxyControl(bool val, SolidColorBrush textclr, SolidColorBrush textboxclr)
        {
            lblAddress.IsEnabled = val;
            lblAddress.Foreground = textclr;
            lblPort.IsEnabled = val;
            lblPort.Foreground = textclr;
            chkEnableAuth.Foreground = textclr;
            chkEnableAuth.IsEnabled = val;
            textAddress.Background = textboxclr;
            textAddress.IsEnabled = val;
            textPort.Background = textboxclr;
            textPort.IsEnabled = val;
            textUserName.Background = textboxclr;
            textUserName.IsEnabled = val;
            textPassword.Background = textboxclr;
            textPassword.IsEnabled = val;
            lblUserName.IsEnabled = val;
            lblUserName.Foreground = textclr;
            lblPassword.IsEnabled = val;
            lblPassword.Foreground = textclr;
            // Enabling or disabling the proxy group switches the auth fields along with it, so the
            // auth checkbox is set again from its current state. The true-then-false toggle makes
            // sure its handler runs to re-sync those fields.
            if (chkEnableAuth.IsChecked != true)
            {
                chkEnableAuth.IsChecked = true;
                chkEnableAuth.IsChecked = false;
            }
            else
            {
                chkEnableAuth.IsChecked = true;
            }
        }
        /// <summary>
        /// Handles both states by reading the sender's IsChecked, so one method can serve Checked
        /// and Unchecked. It expects the sender to be a CheckBox.
        /// </summary>
        private void chkEnableAuth_Checked(object sender, RoutedEventArgs e)
        {
            if ((sender as CheckBox).IsChecked == true)
            {
                SolidColorBrush blktxt = new SolidColorBrush(Color.FromRgb(0, 0, 0));
                SolidColorBrush txtboxblk = new SolidColorBrush(Color.FromRgb(255, 255, 255));
                SetAuthcontrol(true, blktxt, txtboxblk);
            }
            else
            {
                SolidColorBrush blktxt = new SolidColorBrush(Color.FromRgb(100, 100, 100));
                SolidColorBrush txtboxblk = new SolidColorBrush(Color.FromRgb(216, 216, 216));
                SetAuthcontrol(false, blktxt, txtboxblk);

            }
        }
        /// <summary>
        /// Touches only the username and password pair, leaving address and port as SetProxyControl
        /// set them.
        /// </summary>
        private void SetAuthcontrol(bool val, SolidColorBrush textclr, SolidColorBrush textboxclr)
        {
            textUserName.Background = textboxclr;
            textUserName.IsEnabled = val;
            textPassword.Background = textboxclr;
            textPassword.IsEnabled = val;
            lblUserName.IsEnabled = val;
            lblUserName.Foreground = textclr;
            lblPassword.IsEnabled = val;
            lblPassword.Foreground = textclr;
        }
        private void Cancelbtn_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
        /// <summary>
        /// The dialog stays open when validation fails, so the user can correct the focused field,
        /// and when the settings file can't be written.
        /// </summary>
        private void okbtn_Click(object sender, RoutedEventArgs e)
        {
            if (ValidateSettings())
            {
                if (!SaveSettings())
                {
                    System.Windows.MessageBox.Show("Settings could not be saved.", this.Title);
                    return;
                }
                Close();
            }
        }
        /// <summary>
        /// Checks the fields in screen order and stops at the first problem, showing a message and
        /// focusing that field. A field is checked only when the option that uses it is on.
        /// </summary>
        private bool ValidateSettings()
        {
            if (chkcheckforupdate.IsChecked == true)
            {
                try
                {
                    // Convert.ToInt32 throws both for non-numeric text and for values beyond
                    // Int32, and the catch treats both as non-numeric. For example, "abc" and
                    // "99999999999" both give the numeric message.
                    Convert.ToInt32(textdays.Text);
                }
                catch
                {
                    System.Windows.MessageBox.Show("Number of Days should be numeric.", this.Title);
                    textdays.Focus();
                    return false;
                }
                // Text such as "0" or "400" passes the numeric step but fails here, while "30"
                // passes.
                if (Convert.ToInt32(textdays.Text) > 365 || Convert.ToInt32(textdays.Text) < 1)
                {
                    System.Windows.MessageBox.Show("Number of Days should be in between 1 to 365.", this.Title);
                    textdays.Focus();
                    return false;
                }
            }

            if (rbtnUseProxy.IsChecked == true)
            {
                if (string.IsNullOrWhiteSpace(textAddress.Text))
                {
                    System.Windows.MessageBox.Show("Please Enter Proxy Address.", this.Title);
                    textAddress.Focus();
                    return false;
                }
                if (string.IsNullOrWhiteSpace(textPort.Text))
                {
                    System.Windows.MessageBox.Show("Please Enter Port Number.", this.Title);
                    textPort.Focus();
                    return false;
                }
                try
                {
                    Convert.ToInt32(textPort.Text);
                }
                catch
                {
                    System.Windows.MessageBox.Show("Port Number should be numeric.", this.Title);
                    textPort.Focus();
                    return false;
                }
                // Text such as "70000" parses but is rejected here as out of range, while "8080"
                // passes.
                if (Convert.ToInt32(textPort.Text) > 65535 || Convert.ToInt32(textPort.Text) < 1)
                {
                    System.Windows.MessageBox.Show("Port Number should be in between 1 to 65535.", this.Title);
                    textPort.Focus();
                    return false;
                }
                // Credentials are required only when both the proxy and auth are selected.
                if (chkEnableAuth.IsChecked == true)
                {
                    if (string.IsNullOrWhiteSpace(textUserName.Text))
                    {
                        System.Windows.MessageBox.Show("Please Enter Username.", this.Title);
                        textUserName.Focus();
                        return false;
                    }
                    if (string.IsNullOrWhiteSpace(textPassword.Password))
                    {
                        System.Windows.MessageBox.Show("Please Enter Password.", this.Title);
                        textPassword.Focus();
                        return false;
                    }
                }
            }
            return true;
        }
        /// <summary>
        /// Builds a new utility from the control states rather than editing the loaded one. It
        /// returns SaveConfigFile's result so okbtn_Click can keep the dialog open on failure.
        /// Settings for options that are off are not assigned, so they keep whatever the new
        /// instance holds.
        /// </summary>
        private bool SaveSettings()
        {
            outility = new utility();
            if (chkshowinstallsoft.IsChecked == true)
            {
                outility.ShowInstalledSoftware = true;
            }
            else
            {
                outility.ShowInstalledSoftware = false;
            }

            if (chkcheckforupdate.IsChecked == true)
            {
                outility.IsCheckUpdate = true;
            }
            else
            {
                outility.IsCheckUpdate = false;
            }
            if (chkcheckforupdate.IsChecked == true)
            {
                if (chkIsNotifyAboutNewUpdate.IsChecked == true)
                {
                    outility.IsNotifyAboutNewUpdate = true;
                }
                else
                {
                    outility.IsNotifyAboutNewUpdate = false;
                }
                // Only the notify radio maps to false. If neither radio is checked, as happens
                // after chkIsDownloadUpdatesAuto is cleared, automatic install is saved as true.
                if (rdbnotifytoinstallupdate.IsChecked == true)
                {
                    outility.IsInstallUpdateAuto = false;
                }
                else
                {
                    outility.IsInstallUpdateAuto = true;
                }
                // int.Parse relies on ValidateSettings having already checked that textdays parses
                // and lies in 1 to 365.
                outility.UpdateCheckDuration = int.Parse(textdays.Text);
            }
            if (rbtnUseProxy.IsChecked == true)
            {
                outility.IsUseProxy = true;
                outility.ProxyAddress = textAddress.Text;
                outility.ProxyPort = textPort.Text;

            }
            else
            {
                outility.IsUseProxy = false;
            }
            // Auth is read from this checkbox alone, independent of which proxy radio is selected.
            if (chkEnableAuth.IsChecked == true)
            {
                outility.IsEnableAuth = true;
                outility.AuthUserName = textUserName.Text;
                outility.AuthPassword = textPassword.Password;
            }
            else
            {
                outility.IsEnableAuth = false;
            }
            outility.UpdateSavePath = textdownloadpath.Text;
            return outility.SaveConfigFile("");
        }
        /// <summary>
        /// Any result other than Cancel copies the chosen folder into textdownloadpath. Nothing is
        /// saved until OK, and the folder dialog is disposed after use.
        /// </summary>
        private void btnbrowse_Click(object sender, RoutedEventArgs e)
        {
            Forms.FolderBrowserDialog folderDialog = new Forms.FolderBrowserDialog();
            folderDialog.Description = "Select directory to download files";
            folderDialog.ShowNewFolderButton = false;
            Forms.DialogResult result = folderDialog.ShowDialog();
            if (!(result == Forms.DialogResult.Cancel))
            {
                textdownloadpath.Text = folderDialog.SelectedPath;
                
            }
            folderDialog.Dispose();
        }

        /// <summary>
        /// Handles both states. When checked, it enables the install radios and selects one based
        /// on the stored IsInstallUpdateAuto. When cleared, it greys, disables and unchecks both,
        /// which leaves neither radio selected.
        /// </summary>
        private void chkIsDownloadUpdatesAuto_Checked(object sender, RoutedEventArgs e)
        {
            if (chkIsDownloadUpdatesAuto.IsChecked == true)
            {
                rdbIsInstallUpdateAuto.Foreground = new SolidColorBrush(Color.FromRgb(0, 0, 0));
                rdbIsInstallUpdateAuto.IsEnabled = true;
                rdbnotifytoinstallupdate.Foreground = new SolidColorBrush(Color.FromRgb(0, 0, 0));
                rdbnotifytoinstallupdate.IsEnabled = true;
                if (outility.IsInstallUpdateAuto)
                {
                    rdbIsInstallUpdateAuto.IsChecked = true;
                }
                else
                {
                    rdbnotifytoinstallupdate.IsChecked = true;
                }
            }
            else
            {
                rdbIsInstallUpdateAuto.Foreground = new SolidColorBrush(Color.FromRgb(100, 100, 100));
                rdbIsInstallUpdateAuto.IsEnabled = false;
                rdbIsInstallUpdateAuto.IsChecked = false;
                rdbnotifytoinstallupdate.Foreground = new SolidColorBrush(Color.FromRgb(100, 100, 100));
                rdbnotifytoinstallupdate.IsEnabled = false;
                rdbnotifytoinstallupdate.IsChecked = false;
            }
        }

        /// <summary>
        /// Clears and disables every update option beneath the main checkbox. textdays keeps its
        /// text but is disabled, and ValidateSettings skips it while this box is unchecked.
        /// </summary>
        private void chkcheckforupdate_Unchecked(object sender, RoutedEventArgs e)
        {
            SolidColorBrush colr = new SolidColorBrush(Color.FromRgb(100, 100, 100));
            chkIsNotifyAboutNewUpdate.IsChecked = false;
            chkIsDownloadUpdatesAuto.IsChecked = false;
            rdbnotifytoinstallupdate.IsChecked = false;
            rdbIsInstallUpdateAuto.IsChecked = false;
            chkIsNotifyAboutNewUpdate.IsEnabled = false;
            chkIsDownloadUpdatesAuto.IsEnabled = false;
            rdbnotifytoinstallupdate.IsEnabled = false;
            rdbIsInstallUpdateAuto.IsEnabled = false;

            chkIsNotifyAboutNewUpdate.Foreground = colr;
            chkIsDownloadUpdatesAuto.Foreground = colr;
            rdbnotifytoinstallupdate.Foreground = colr;
            rdbIsInstallUpdateAuto.Foreground = colr;

            textdays.IsEnabled = false;
        }

        /// <summary>
        /// Re-enables the update options and restores their checked state from the stored settings,
        /// not from what was on screen before they were cleared. If the stored notify flag is off,
        /// the download-auto box is checked instead, and its handler then selects an install radio.
        /// </summary>
        private void chkcheckforupdate_Checked(object sender, RoutedEventArgs e)
        {
            SolidColorBrush colr = new SolidColorBrush(Color.FromRgb(0, 0, 0));
            chkIsNotifyAboutNewUpdate.IsEnabled = true;
            chkIsDownloadUpdatesAuto.IsEnabled = true;
            rdbnotifytoinstallupdate.IsEnabled = true;
            rdbIsInstallUpdateAuto.IsEnabled = true;

            chkIsNotifyAboutNewUpdate.Foreground = colr;
            chkIsDownloadUpdatesAuto.Foreground = colr;
            rdbnotifytoinstallupdate.Foreground = colr;
            rdbIsInstallUpdateAuto.Foreground = colr;

            if (outility.IsNotifyAboutNewUpdate)
            {
                chkIsNotifyAboutNewUpdate.IsChecked = true;
            }
            else
            {
                chkIsDownloadUpdatesAuto.IsChecked = true;
            }
            textdays.IsEnabled = true;
            // Refills the days box from the stored duration, which replaces any value typed before
            // the box was unchecked.
            textdays.Text = outility.UpdateCheckDuration.ToString();
        }
    }
}
