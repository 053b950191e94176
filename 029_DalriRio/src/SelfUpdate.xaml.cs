using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Diagnostics;
using System.IO.Compression;
using System.Windows.Documents;
using System.Windows.Media;
using System.Linq;
using System.Text.RegularExpressions;
using System.ComponentModel;
using System.Windows.Threading;

namespace DalriRio
{
    /// <summary>
    /// Interaction logic for SelfUpdate.xaml
    /// </summary>
    public partial class SelfUpdate : Window
    {
        /// <summary>
        /// Maps an outer key to an inner map of update name to a packed "(key=value)(key=value)"
        /// string; only the first inner entry is ever used.
        /// </summary>
        Dictionary<string, Dictionary<string, string>> updateDict;
        MainWindow omainwindow;
        string topath, path, updatename;
        WebClient wc;

        /// <summary>
        /// These hold the current install run, the installer it launched, and the bar that both
        /// download and install progress handlers update.
        /// </summary>
        BackgroundWorker Installworker = null;
        Process process = null;
        ProgressBar mainpb = null;


        public SelfUpdate(Dictionary<string, Dictionary<string, string>> odict, string mvartopath, MainWindow window)
        {
            InitializeComponent();
            updateDict = odict;
            omainwindow = window;
            topath = mvartopath;
            InitializeWindow();
        }
        protected override void OnSourceInitialized(EventArgs e)
        {
            IconHelper.RemoveIcon(this);
        }
        private void InitializeWindow()
        {
            // The indexers below throw KeyNotFoundException if DetailPath, Size, ReleaseDate or
            // Comment is missing from the parsed string.
            Dictionary<string, string> info_dict = GetUpdateInfo();
            path = info_dict["DetailPath"];
            updatename = info_dict["UpdateName"];

            txtupdatename.Text = omainwindow.GetUpdateNameWithOutDash(updatename);
            txtsize.Text = "Size : " + info_dict["Size"];
            txtreleasedate.Text = info_dict["ReleaseDate"];
            txtcomment.Text = info_dict["Comment"];

            // Drops the last path segment and appends ReadMe.pdf: "a/b/Update.zip" gives
            // "a/b/ReadMe.pdf".
            List<string> splits = path.Split('/').ToList();
            splits.RemoveAt(splits.Count - 1);
            string stringpath = string.Join("/", splits) + "/ReadMe.pdf";

            TextBlock block = new TextBlock() { FontSize = 13 };
            block.Inlines.Add("Refer ");
            Hyperlink hyperlink = new Hyperlink() { Tag = stringpath, TextDecorations = null, Foreground = new SolidColorBrush(Color.FromRgb(0, 0, 255)) };
            hyperlink.Inlines.Add("Release notes");
            
            // The link's click and hover handlers live on the main window, and the link carries
            // the PDF location in its Tag.
            hyperlink.Click += omainwindow.readme_click;
            hyperlink.MouseEnter += omainwindow.Butreadme_MouseEnter;
            hyperlink.MouseLeave += omainwindow.Butreadme_MouseLeave;
            block.Inlines.Add(hyperlink);
            block.Inlines.Add(" for more details.");
            spvestupdateInfo.Children.Add(block);

            // Both panels are named spvestupdatebutton, and GetbtnPanel relies on that to find the
            // outer panel and then the inner one. The inner panel is the one later cleared and
            // refilled. The unnamed 232-wide spacer comes first, so the button sits to its right.
            StackPanel mainStackpanel = new StackPanel() { Name = "spvestupdatebutton", Margin = new Thickness(0, 10, 0, 0), Orientation = Orientation.Horizontal };
            StackPanel SpaceSP = new StackPanel() { Width = 232 };
            StackPanel buttonStackpanel = new StackPanel() { Name = "spvestupdatebutton", Orientation = Orientation.Horizontal };

            Button btn = GetUpdateBtn("Install", path, Color.FromRgb(46, 184, 123));
            btn.Margin = new Thickness(0, 0, 0, 2);
            // The button's Tag holds the download path, and DownloadSelfUpdate reads it back from
            // there.
            btn.Click += DownloadSelfUpdate;
            
            buttonStackpanel.Children.Add(btn);
            mainStackpanel.Children.Add(SpaceSP);
            mainStackpanel.Children.Add(buttonStackpanel);
            spvestupdateInfo.Children.Add(mainStackpanel);
        }

        private Dictionary<string, string> GetUpdateInfo()
        {
            foreach (var UpdateName in updateDict)
            {
                foreach (var Item in UpdateName.Value)
                {
                    // Strips the outer parentheses and splits at each ")(" that is followed by
                    // "word=". For example, "(DetailPath=a/b.zip)(Size=2 MB)" becomes
                    // "DetailPath=a/b.zip" and "Size=2 MB".
                    string[] splits = Regex.Split(Item.Value.Substring(1, Item.Value.Length - 2), @"\)\((?=\w+=)");
                    // Each part is split at its first '=' only, so values may contain '='. A part
                    // with no '=' or a repeated key makes this throw.
                    Dictionary<string, string> info_dict = splits.Select(item => item.Split(new[] { '=' }, 2))
                                .ToDictionary(s => s[0], s => s[1]);
                    info_dict["UpdateName"] = Item.Key;
                    // Returns on the first inner entry, so any further updates are ignored. Null
                    // comes back only when there is no inner entry at all.
                    return info_dict;
                }
            }
            return null;
        }

        private Button GetUpdateBtn(string name, string detailpath, Color clr)
        {
            TextBlock myTextBlock = new TextBlock() { Text = name, FontSize = 15, VerticalAlignment = VerticalAlignment.Center, HorizontalAlignment = HorizontalAlignment.Right, Foreground = new SolidColorBrush(Colors.White) };
            Button btn = new Button() { Content = myTextBlock, BorderThickness = new Thickness(0), Background = new SolidColorBrush(clr), Width = 140, Height = 32, Tag = detailpath };
            btn.MouseEnter += Butupdate_MouseEnter;
            btn.MouseLeave += Butupdate_MouseLeave;
            return btn;
        }
        /// <summary>
        /// Restores only the background colour, not the hover style set on enter.
        /// Mouse.OverrideCursor is application-wide, so this reset is what ends the hand cursor.
        /// </summary>
        public void Butupdate_MouseLeave(object sender, MouseEventArgs e)
        {
            (sender as Button).Background = new SolidColorBrush(Color.FromRgb(46, 184, 123));
            Mouse.OverrideCursor = Cursors.Arrow;
        }

        public void Butupdate_MouseEnter(object sender, MouseEventArgs e)
        {
            Mouse.OverrideCursor = Cursors.Hand;
            (sender as Button).Style = (Style)FindResource("InstallBtnhover");

        }

        private void DownloadUpdate(string path)
        {
            try
            {
                WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoapClient proxy = new DalriRio.WELRITOUpdateManagerServiceReference.WELRITOUpdateManagerServiceRefrenceSoapClient();

                wc = new WebClient();
                wc.DownloadProgressChanged += worker_ProgressChanged;
                wc.DownloadFileCompleted += client_DownloadFileCompleted;

                // The save location comes from the main window, and a null result becomes an empty
                // file name. Progress and completion are delivered to the two handlers below.
                wc.DownloadFileAsync(new Uri(path), omainwindow.GetSavePath(path) ?? "");
                proxy = null;

            }
            catch (Exception ex)
            {
                // If the download cannot be started, the Install button is put back so the user
                // can retry.
                MessageBox.Show(ex.Message, this.Title);
                StackPanel btnpanel = GetbtnPanel();
                btnpanel.Children.Clear();
                Button btnInstall = GetUpdateBtn("Install", path, Color.FromRgb(46, 184, 123));
                btnInstall.Click += DownloadSelfUpdate;
                btnpanel.Children.Add(btnInstall);
            }
        }

        /// <summary>
        /// Writes the download percentage straight into whichever bar SetProgressandCancelButton
        /// last created.
        /// </summary>
        private void worker_ProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            if (mainpb != null)
            {
                mainpb.Value = e.ProgressPercentage;
            }
        }

        private void client_DownloadFileCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            StackPanel btnpanel = GetbtnPanel();
            // A cancel from cancel_download arrives here with Cancelled set and shows no message;
            // only errors are reported.
            if (e.Cancelled == true || e.Error != null)
            {
                if (e.Error != null)
                {
                    MessageBox.Show(e.Error.Message, this.Title);
                }
                btnpanel.Children.Clear();
                Button btnInstall = GetUpdateBtn("Install", path, Color.FromRgb(46, 184, 123));
                btnInstall.Click += DownloadSelfUpdate;
                btnpanel.Children.Add(btnInstall);
                // A leftover package at topath is deleted, so DownloadSelfUpdate's existence check
                // cannot later skip the download and install an incomplete file.
                if (System.IO.File.Exists(System.IO.Path.Combine(topath, updatename + ".exe")))
                {
                    System.IO.File.Delete(System.IO.Path.Combine(topath, updatename + ".exe"));
                }
            }
            else
            {
                InstallSelfUpdate();
            }
        }

        /// <summary>
        /// Replaces the download controls with an install bar and cancel button, then starts the
        /// background install.
        /// </summary>
        private void InstallSelfUpdate()
        {
            SetProgressandCancelButton("", "", false);
            GetInstall();
        }

        /// <summary>
        /// Returns null if either named panel is missing, and every caller then fails when it
        /// touches Children.
        /// </summary>
        private StackPanel GetbtnPanel()
        {
            StackPanel mybtnpanel= null;
            foreach (var item1 in spvestupdateInfo.Children.OfType<StackPanel>())
            {
                if (item1.Name == "spvestupdatebutton")
                {
                    foreach (var btnpanel in item1.Children.OfType<StackPanel>())
                    {
                        if (btnpanel.Name == "spvestupdatebutton")
                        {
                            mybtnpanel = btnpanel;
                            break;
                        }
                    }
                }
            }
            return mybtnpanel;
        }

        /// <summary>
        /// On OK the update proceeds; on Cancel the window is left unchanged.
        /// </summary>
        private void DownloadSelfUpdate(object sender, EventArgs e)
        {
            string _path = (sender as Button).Tag.ToString();

            string sMessage = "You must restart your system for the configuration changes made to VEST Desktop App Update Manager to take effect.\n\nClick OK to restart now.";
            if (MessageBoxResult.OK == MessageBox.Show(sMessage, this.Title, MessageBoxButton.OKCancel))
            {
                // A package already present at topath skips the download and goes straight to
                // installing.
                if (!System.IO.File.Exists(System.IO.Path.Combine(topath, updatename + ".exe")))
                {
                    SetProgressandCancelButton("", _path, true);
                    DownloadUpdate(_path);
                }
                else
                {
                    InstallSelfUpdate();
                }
            }
        }

        /// <summary>
        /// Both callers pass an empty UpdateID, so the bar and the cancel button get empty names.
        /// Isdownload chooses the label, the bar colour, and whether cancel stops the download or
        /// the installer.
        /// </summary>
        private void SetProgressandCancelButton(string UpdateID, string detailpath, bool Isdownload)
        {
            StackPanel mybtnpanel = GetbtnPanel();
            mybtnpanel.Children.Clear();

            StackPanel myspBtnContainer = new StackPanel() { Orientation = Orientation.Vertical };
            TextBlock myTextBlock = new TextBlock() { FontSize = 13, Foreground = new SolidColorBrush(Color.FromRgb(170, 170, 170)) };
            ProgressBar mypb;

            if (Isdownload)
            {
                mypb = new ProgressBar() { Minimum = 0, Maximum = 100, Name = UpdateID, Width = 119, Height = 10, Style = (Style)FindResource("ProgressBarStyle"), Tag = detailpath, VerticalAlignment = VerticalAlignment.Center };
            }
            else
            {
                mypb = new ProgressBar() { Minimum = 0, Maximum = 100, Name = UpdateID, Width = 119, Height = 10, Style = (Style)FindResource("ProgressBarStyle"), Foreground = new SolidColorBrush(Color.FromRgb(0, 0, 0)), Tag = detailpath, VerticalAlignment = VerticalAlignment.Center };
            }
            myspBtnContainer.Children.Add(mypb);
            myspBtnContainer.Children.Add(myTextBlock);

            Image img = new Image() { Source = (ImageSource)this.FindResource("cancel") };
            StackPanel spbtnCancel = new StackPanel() { Orientation = Orientation.Horizontal };
            spbtnCancel.Children.Add(img);
            Button btnCancel = new Button() { Name = UpdateID, Content = spbtnCancel, Width = 15, Height = 15, Margin = new Thickness(6, 0, 0, 0), BorderThickness = new Thickness(0), VerticalAlignment = VerticalAlignment.Top };
            if (Isdownload)
            {
                myTextBlock.Text = "Downloading...";
                btnCancel.Click += cancel_download;
            }
            else
            {
                btnCancel.Click += cancel_install;
                myTextBlock.Text = "installing...";
            }
            // Set here so that whichever progress handler runs next drives this new bar.
            mainpb = mypb;
            mybtnpanel.Children.Add(myspBtnContainer);
            mybtnpanel.Children.Add(btnCancel);
        }

        private void GetInstall()
        {
            // A new worker is created for each install. Progress reporting and cancellation must
            // be enabled, or ReportProgress and CancelAsync throw InvalidOperationException.
            Installworker = new BackgroundWorker();
            Installworker.WorkerReportsProgress = true;
            Installworker.WorkerSupportsCancellation = true;
            Installworker.ProgressChanged += Installworker_ProgressChanged;
            Installworker.RunWorkerCompleted += Installworker_RunWorkerCompleted;
            Installworker.DoWork += Installworker_DoWork;
            Installworker.RunWorkerAsync();
        }
        private void cancel_install(object sender, EventArgs e)
        {
            // Does nothing until an installer process has been assigned.
            if (mainpb != null && process != null)
            {
                // CloseMainWindow only asks the process to close its main window; it does not kill
                // it.
                process.CloseMainWindow();
                Installworker.CancelAsync();
            }
        }

        private void Installworker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (mainpb != null)
            {
                // Steps the bar one unit at a time, pumping the dispatcher between steps so each
                // step renders. From 10, a report of 20 runs i = 10 to 20, adding 1 eleven times
                // to reach 21. A report below the current value changes nothing.
                int value = (int)mainpb.Value;
                for (var i = value; i <= e.ProgressPercentage; i++)
                {
                    mainpb.Value = mainpb.Value + 1;
                    System.Windows.Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, new Action(() => { }));

                }
            }
        }


        /// <summary>
        /// Runs on a background thread. ReportProgress is delivered to
        /// Installworker_ProgressChanged on the UI thread, and message boxes go through
        /// Dispatcher.Invoke. This method returns once the installer is launched, not when it
        /// exits.
        /// </summary>
        private void Installworker_DoWork(object sender, DoWorkEventArgs e)
        {
            Installworker.ReportProgress(5);
            var name = (string)e.Argument;
            if (System.IO.File.Exists(System.IO.Path.Combine(topath, updatename + ".exe")))
            {
                try
                {
                    Installworker.ReportProgress(10);
                    DeployApplications();
                }
                catch (Exception ex)
                {
                    Dispatcher.Invoke(() => MessageBox.Show(ex.Message, this.Title));
                }
            }
        }

        private void Installworker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            bool IsCancle = false;
            try
            {
                // Waits for the installer to exit while pumping the dispatcher at Background
                // priority, so the window keeps rendering. If no process was started, reading
                // HasExited throws; that is caught and treated as a cancel.
                while (!process.HasExited)
                {
                    System.Windows.Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, new Action(() => { }));

                }
            }
            catch (Exception ex)
            {
                IsCancle = true;
            }

            if (e.Cancelled == true)
            {
                IsCancle = true;
            }

            // A normal finish closes this window; otherwise the Install button is restored for
            // another try.
            if (IsCancle == false)
            {
                this.Close();
            }
            else
            {
                StackPanel btnpanel = GetbtnPanel();
                btnpanel.Children.Clear();
                Button btnInstall = GetUpdateBtn("Install", path, Color.FromRgb(46, 184, 123));
                btnInstall.Click += DownloadSelfUpdate;
                btnpanel.Children.Add(btnInstall);
            }
        }

        /// <summary>
        /// Treats the downloaded .exe as a zip archive, extracts it and launches the installer
        /// inside, reporting progress from 20 to 50 along the way.
        /// </summary>
        public void DeployApplications()
        {
            // Directory Path
            string directory = "";

            // If the package is missing, directory stays empty, Directory.GetFiles below throws,
            // and the final catch shows the message.
            if (System.IO.File.Exists(topath + "\\" + updatename + ".exe"))
            {
                try
                {
                    Installworker.ReportProgress(20);
                    using (ZipArchive archive = ZipFile.Open(System.IO.Path.Combine(topath, updatename + ".exe"), ZipArchiveMode.Read))
                    {
                        foreach (ZipArchiveEntry entry in archive.Entries)
                        {
                            if (System.IO.Directory.Exists(System.IO.Path.Combine("C:\\VEST", updatename)))
                            {
                                Installworker.ReportProgress(25);
                                System.IO.Directory.Delete(System.IO.Path.Combine("C:\\VEST", updatename), true);
                                Installworker.ReportProgress(30);
                            }
                        }
                    }

                    ZipFile.ExtractToDirectory(System.IO.Path.Combine(topath, updatename + ".exe"), "C:\\VEST");
                    // The archive is expected to hold a top folder named updatename, and that
                    // folder is searched for the installer.
                    directory = System.IO.Path.Combine("C:\\VEST", updatename);
                    Installworker.ReportProgress(35);

                }
                catch (UnauthorizedAccessException unauthorizedAccessException)
                {
                    // Without write access to C:\VEST, the same clear-and-extract is repeated
                    // under topath. An exception inside this fallback is not caught by the sibling
                    // catch and reaches DoWork's handler instead.
                    Installworker.ReportProgress(25);
                    using (ZipArchive archive = ZipFile.Open(System.IO.Path.Combine(topath, updatename + ".exe"), ZipArchiveMode.Read))
                    {
                        foreach (ZipArchiveEntry entry in archive.Entries)
                        {
                            if (System.IO.Directory.Exists(System.IO.Path.Combine(topath, updatename)))
                            {
                                Installworker.ReportProgress(30);
                                System.IO.Directory.Delete(System.IO.Path.Combine(topath, updatename), true);
                                Installworker.ReportProgress(35);
                            }
                        }
                    }

                    ZipFile.ExtractToDirectory(System.IO.Path.Combine(topath, updatename + ".exe"), topath);
                    directory = System.IO.Path.Combine(topath, updatename);
                    Installworker.ReportProgress(40);

                }
                catch (Exception ex)
                {
                    Dispatcher.Invoke(() => MessageBox.Show(ex.Message, this.Title));
                    return;
                }
            }

            try
            {
                process = new Process();
                ProcessStartInfo info = new ProcessStartInfo();
                info.WindowStyle = ProcessWindowStyle.Hidden;
                info.FileName = "cmd.exe";

                // GetFiles returns full paths, so Path.Combine(directory, file) below yields file
                // unchanged.
                var files = Directory.GetFiles(directory);

                foreach (var file in files)
                {
                    string ext = System.IO.Path.GetExtension(System.IO.Path.Combine(directory, file));
                    // The first .msp or .exe in GetFiles order wins. A .msp is applied as a patch
                    // by msiexec, with /qn for no UI and /forcerestart; an .exe is run directly.
                    // cmd /C ends once the command returns.
                    if (ext == ".msp")
                    {
                        Installworker.ReportProgress(45);
                        info.Arguments = "/C msiexec /p \"" + System.IO.Path.Combine(directory, file) + "\" /qn /forcerestart ";
                        break;
                    }
                    else if (ext == ".exe")
                    {
                        Installworker.ReportProgress(45);
                        info.Arguments = "/C \"" + System.IO.Path.Combine(directory, file) + "\"";
                        break;
                    }
                }

                // runas asks Windows to run the command elevated, which can bring up a consent
                // prompt.
                info.Verb = "runas";

                process.StartInfo = info;
                process.EnableRaisingEvents = true;
                process.Start();
                Installworker.ReportProgress(50);
            }
            catch (Exception ex)
            {
                Dispatcher.Invoke(() => MessageBox.Show(ex.Message, this.Title));
            }
        }

        private void cancel_download(object sender, EventArgs e)
        {
            if (mainpb != null && wc!=null)
            {
                wc.CancelAsync();
            }
        }

        /// <summary>
        /// Hides the window as it closes.
        /// </summary>
        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            this.Hide();
        }
    }
}
