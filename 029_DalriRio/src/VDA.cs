/*
 * Runs a single-instance tray application that periodically checks for product updates and opens
 * its main window on request. Startup claims a named mutex, builds the tray icon and menu, and
 * starts two dispatcher timers. One timer runs checkupdate once enough whole days have passed
 * since the last check. The other polls a shared VDA.txt file for a show command. The tray
 * handlers, the polling timer and checkupdate share one lazily created MainWindow, and they
 * repeatedly create fresh LanleRix.utility objects to read and save settings, while SetWindow,
 * GetWindowHandle and AutomationElementHelpers wrap the Win32 and UI Automation calls.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Management;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Security.Permissions;
using System.Security.Principal;
using System.Threading;
using System.Timers;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Linq;
using Microsoft.Toolkit.Uwp.Notifications;
using LanleRix;

namespace DalriRio
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : System.Windows.Application
    {

        /// <summary>
        /// Created in the constructor and configured in Application_Startup; its context menu item
        /// 0 is the disabled last-check label that several methods rewrite through Items[0].
        /// </summary>
        private readonly NotifyIcon trayicon;

        /// <summary>
        /// Replaced with a new LanleRix.utility before most reads and saves, so each use sees
        /// whatever settings the previous save left.
        /// </summary>
        private LanleRix.utility outility;
        /// <summary>
        /// Ticks every two seconds, but only when IsCheckUpdate was set at startup, to decide
        /// whether a scheduled update check is due.
        /// </summary>
        private System.Windows.Threading.DispatcherTimer dispatcherTimer;
        /// <summary>
        /// Ticks every 0.1 seconds for the whole run to poll VDA.txt for a show request.
        /// </summary>
        private System.Windows.Threading.DispatcherTimer dispatcherTimerForOpening;

        /// <summary>
        /// Single main window shared by the open, tray and check paths; created lazily by whichever
        /// path needs it first and reused afterwards.
        /// </summary>
        private MainWindow oMainWindow = null;
        /// <summary>
        /// Static so the named single-instance mutex stays referenced, and thus held, for the life
        /// of the process.
        /// </summary>
        private static Mutex myMutex;
        public App()
        {
            dispatcherTimer = new System.Windows.Threading.DispatcherTimer();
            dispatcherTimerForOpening = new System.Windows.Threading.DispatcherTimer();
            trayicon = new NotifyIcon();
        }
        /// <summary>
        /// Non-null only while a failed product lookup in checkupdate waits out its two-hour retry
        /// window; dispatcherTimer_Tick starts no check while it is set.
        /// </summary>
        private System.Windows.Threading.DispatcherTimer dispatcherTimerForInternet = null;
        private bool IsStartbyWindow = false;
        /// <summary>
        /// Moment checkupdate began the retry wait; dispatcherTimerForInternet_Tick compares it
        /// with now minus two hours.
        /// </summary>
        private System.DateTime LastIntenertCheck;
        /// <summary>
        /// Any command-line argument marks a start without showing the window, so the app only sits
        /// in the tray. With one argument, for example, the Show call below is skipped, but the
        /// tray icon and both timers are still set up.
        /// </summary>
        private void Application_Startup(object sender, StartupEventArgs e)
        {
            if (e.Args.Count() > 0)
            {
                IsStartbyWindow = true;
            }
            bool createdNew;
            // initiallyOwned is true, so the first instance holds the mutex and any later instance
            // sees createdNew as false.
            myMutex = new Mutex(true, "DALRIRIOMUTEX", out createdNew);
            if (createdNew)
            {

            }
            else
            {

                // Another instance already holds the mutex, so this one starts VDAInitiator.exe
                // from the application folder and kills itself. The code below therefore runs only
                // in the first instance.
                string applicationFolderPath = AppDomain.CurrentDomain.BaseDirectory;
                string VDAInitiatorPath = Path.Combine(applicationFolderPath, "VDAInitiator.exe");
                Process proc = new Process();
                proc.StartInfo.FileName = VDAInitiatorPath;
                proc.Start();
                Process.GetCurrentProcess().Kill();
            }
            string applicationFolderPath1 = AppDomain.CurrentDomain.BaseDirectory;
            trayicon.Icon = new System.Drawing.Icon(Path.Combine(applicationFolderPath1,
                @"Image Resource\WELRITO-Desktop-App-16.ico"));
            trayicon.Visible = true;
            trayicon.Text = "WELRITO Desktop App Update Manager";
            trayicon.MouseClick += Trayicon_Click;

            // Menu order matters: item 0 is the disabled last-check label that other methods
            // update by index.
            trayicon.ContextMenuStrip = new ContextMenuStrip();

            outility = new LanleRix.utility();
            trayicon.ContextMenuStrip.Items.Add("Last update check " + outility.LastUpdateCheck);
            trayicon.ContextMenuStrip.Items[0].Enabled = false;

            ToolStripItem SettingsItem = trayicon.ContextMenuStrip.Items.Add("Settings");
            SettingsItem.Click += OnSettingsClick;

            ToolStripItem OpenntItem = trayicon.ContextMenuStrip.Items.Add("Open");
            OpenntItem.Click += OnOpenClick;
            ToolStripItem exitItem = trayicon.ContextMenuStrip.Items.Add("Exit");
            exitItem.Click += OnQuiteClick;
            // The field is still null at startup, so this stop has no effect on first launch.
            if (dispatcherTimerForInternet != null)
            {
                dispatcherTimerForInternet.Stop();
            }

            // On a normal launch the window is shown and IsNotification is saved as false, the
            // opposite of the true value checkupdate saves.
            if (IsStartbyWindow == false)
            {
                if (this.oMainWindow == null)
                {
                    this.oMainWindow = new MainWindow(true, false, false);
                }

                outility = new LanleRix.utility();
                trayicon.ContextMenuStrip.Items[0].Text = "Last update check " + outility.LastUpdateCheck;
                oMainWindow.Show();
                outility = new LanleRix.utility();
                outility.IsNotification = false;
                outility.SaveConfigFile("");
            }




            // When IsStartbyWindow is set, outility here is still the instance created for the
            // menu label.
            if (outility.IsCheckUpdate)
            {
                dispatcherTimer.Tick += new EventHandler(dispatcherTimer_Tick);
                dispatcherTimer.Interval = TimeSpan.FromSeconds(2);
                dispatcherTimer.Start();
            }

            // Started regardless of arguments or settings.
            dispatcherTimerForOpening.Tick += new EventHandler(dispatcherTimerForOpening_Tick);
            dispatcherTimerForOpening.Interval = TimeSpan.FromSeconds(0.1);
            dispatcherTimerForOpening.Start();
        }

        /// <summary>
        /// Returns true only when the current token is in the Administrators role; under UAC an
        /// unelevated process reports false.
        /// </summary>
        private bool IsAdmin()
        {
            WindowsIdentity identity = WindowsIdentity.GetCurrent();
            WindowsPrincipal principal = new WindowsPrincipal(identity);
            return principal.IsInRole(WindowsBuiltInRole.Administrator);
        }

        /// <summary>
        /// Relaunches the update manager executable through the shell's runas verb, which requests
        /// elevation. If the user declines, Process.Start throws Win32Exception and the current
        /// process keeps running. Otherwise the current process kills itself once the elevated copy
        /// has started.
        /// </summary>
        internal static void RestartElevated()
        {
            ProcessStartInfo startInfo = new ProcessStartInfo();
            startInfo.UseShellExecute = true;
            startInfo.WorkingDirectory = Environment.CurrentDirectory;
            string[] path = { AppDomain.CurrentDomain.BaseDirectory + "WELRITO Desktop App Update Manager.exe" };
            // Path.Combine over a one-element array returns that single, already joined path.
            string appFullPath = Path.Combine(path);
            startInfo.FileName = appFullPath;
            startInfo.Verb = "runas";
            try
            {
                Process p = Process.Start(startInfo);
            }
            catch (System.ComponentModel.Win32Exception)
            {
                return; // If cancelled, do nothing
            }
            Process.GetCurrentProcess().Kill();
        }
        [Flags]
        public enum MouseEvent : int
        {
            Leftdown = 0x02,
            Leftup = 0x04,
        }
        [DllImport("user32.dll")]
        private static extern void mouse_event(uint flags, uint x, uint y, uint data, int extraInfo);

        private static bool NotificationAreaClicked = false;
        /// <summary>
        /// Walks the notification icons lazily and invokes the first one whose accessible name
        /// starts with the tray text set at startup. Breaking out early stops the enumerator, so
        /// the overflow part of EnumNotificationIcons is reached only when no visible icon matched.
        /// </summary>
        private void OpenAppFromTray()
        {
            foreach (AutomationElement oTray in EnumNotificationIcons())
            {
                string ontrayname = oTray.GetCurrentPropertyValue(AutomationElement.NameProperty) as string;
                if (ontrayname.StartsWith("WELRITO Desktop App Update Manager"))
                {
                    AutomationElementHelpers.InvokeButton(oTray);
                    break;
                }
            }
        }
        /// <summary>
        /// First yields the buttons under the element with automation id 1504. It then focuses and
        /// invokes the element with id 1502 and, only if that element supports InvokePattern,
        /// yields the children of the element Findoverflow returns. Because this is an iterator,
        /// these UI actions happen during enumeration rather than at the call.
        /// </summary>
        public static IEnumerable<AutomationElement> EnumNotificationIcons()
        {

            AutomationElement UserArea = AutomationElementHelpers.Findelementbyautomationid(AutomationElement.RootElement, "1504");
            if (UserArea != null)
            {
                foreach (var button in UserArea.EnumChildButtons())
                {
                    yield return button;
                }
            }

            AutomationElement chevron = AutomationElementHelpers.Findelementbyautomationid(AutomationElement.RootElement, "1502");
            if (chevron != null)
            {
                chevron.SetFocus();
                if (chevron.InvokeButton())
                {
                    // If Findoverflow returns null, EnumChildButtons yields nothing instead of
                    // failing.
                    AutomationElement overflowArea = AutomationElementHelpers.Findoverflow(AutomationElement.RootElement, "1504");
                    NotificationAreaClicked = true;
                    foreach (var button in overflowArea.EnumChildButtons())
                    {
                        yield return button;
                    }
                }
            }
        }


        /// <summary>
        /// Reads CurrentBuild from HKLM and treats build 22000 or higher as Windows 11, so "22631"
        /// gives true and "19045" gives false. A missing key, a missing value or a non-numeric
        /// string all end at false.
        /// </summary>
        public static bool CheckIfWindows11()
        {
            try
            {
                // it opens the CurrentVersion key with the reading access for all users
                Microsoft.Win32.RegistryKey registry = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows NT\CurrentVersion");
                if (registry != null)
                {
                    //it accesses the registry above and finds the value that has "CurrentBuild"
                    string currentBuild = Convert.ToString(registry.GetValue("CurrentBuild"));
                    int windowsBuild = int.Parse(currentBuild);
                    return (windowsBuild >= 22000);
                }
            }
            catch (Exception)
            {
                // if registry can't be read (for some reason)
            }
            return false;
        }


        /// <summary>
        /// Returns the System Up Time counter value, which is in seconds, as a TimeSpan; the
        /// counter is disposed after the read.
        /// </summary>
        public TimeSpan UpTime()
        {
            using (var uptime = new PerformanceCounter("System", "System Up Time"))
            {
                uptime.NextValue();       //Call this an extra time before reading its value
                return TimeSpan.FromSeconds(uptime.NextValue());
            }
        }

        public static void log(string str)
        {
        }

        /// <summary>
        /// Kills a process tree depth-first. WMI lists the processes whose ParentProcessID equals
        /// pid, recursion kills each child's subtree, and the parent is killed last. With pid 10
        /// having child 20, which has child 30, the order is 30, 20, 10. A process that has already
        /// exited is skipped, because GetProcessById throws and the exception is swallowed.
        /// </summary>
        private void KillProcessAndChildrens(int pid)
        {
            ManagementObjectSearcher processSearcher = new ManagementObjectSearcher
              ("Select * From Win32_Process Where ParentProcessID=" + pid);
            ManagementObjectCollection processCollection = processSearcher.Get();

            // We must kill child processes first!
            if (processCollection != null)
            {
                foreach (ManagementObject mo in processCollection)
                {
                    KillProcessAndChildrens(Convert.ToInt32(mo["ProcessID"])); //kill child processes(also kills childrens of childrens etc.)
                }
            }

            // Then kill parents.
            try
            {
                Process proc = Process.GetProcessById(pid);
                if (!proc.HasExited) proc.Kill();
            }
            catch (ArgumentException) { }
            catch (Exception) { }
        }

        /// <summary>
        /// Sets the window's wasShoutdown flag before calling Close. Disposing the tray icon
        /// removes it from the notification area before the application shuts down.
        /// </summary>
        private void OnQuiteClick(object sender, EventArgs e)
        {
            if (this.oMainWindow != null)
            {
                oMainWindow.wasShoutdown = true;
                this.oMainWindow.Close();
            }
            trayicon.Dispose();
            System.Windows.Application.Current.Shutdown();
        }

        /// <summary>
        /// Follows the same sequence as TrayLeftButtonClick: create the window if needed, refresh
        /// the last-check label from freshly read settings, show the window and save IsNotification
        /// false. It then brings the window forward with SetWindow and restores it from minimized
        /// on the dispatcher.
        /// </summary>
        private void OnOpenClick(object sender, EventArgs e)
        {
            if (this.oMainWindow == null)
            {
                this.oMainWindow = new MainWindow(true, false, false);
            }
            outility = new LanleRix.utility();
            trayicon.ContextMenuStrip.Items[0].Text = "Last update check " + outility.LastUpdateCheck;
            oMainWindow.Show();
            outility = new LanleRix.utility();
            outility.IsNotification = false;
            outility.SaveConfigFile("");
            SetWindow(Process.GetCurrentProcess());
            System.Windows.Application.Current.Dispatcher.Invoke(() => oMainWindow.WindowState = System.Windows.WindowState.Normal);
        }
        /// <summary>
        /// Settings is shown modally, so this handler returns only after the dialog closes.
        /// </summary>
        private void OnSettingsClick(object sender, EventArgs e)
        {
            Settings settings = new Settings();
            settings.ShowDialog();
        }
        /// <summary>
        /// The right button opens the context menu; every other button opens the main window.
        /// </summary>
        private void Trayicon_Click(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                trayicon.ContextMenuStrip.Show();
            }
            else
            {
                TrayLeftButtonClick();
            }
        }
        /// <summary>
        /// Invoked by a left tray click and by the polling timer when VDA.txt asks for the window
        /// to be shown.
        /// </summary>
        private void TrayLeftButtonClick()
        {
            if (this.oMainWindow == null)
            {
                this.oMainWindow = new MainWindow(true, false, false);
            }
            outility = new LanleRix.utility();
            trayicon.ContextMenuStrip.Items[0].Text = "Last update check " + outility.LastUpdateCheck;
            oMainWindow.Show();
            outility = new LanleRix.utility();
            outility.IsNotification = false;
            outility.SaveConfigFile("");
            SetWindow(Process.GetCurrentProcess());
            System.Windows.Application.Current.Dispatcher.Invoke(() => oMainWindow.WindowState = System.Windows.WindowState.Normal);
        }
        [DllImport("user32.dll", EntryPoint = "ShowWindow", CharSet = CharSet.Unicode)]
        private static extern bool ShowWindow(IntPtr hWnd, int nCmdShow);
        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        private static extern bool SetForegroundWindow(IntPtr hWnd);
        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        private static extern IntPtr SendMessage(IntPtr hWnd, uint Msg, IntPtr wParam, IntPtr lParam);

        /// <summary>
        /// WM_SHOWWINDOW is 0x0018, and 3 as its lParam is the Win32 parent-opening status.
        /// </summary>
        private const uint MOUSEEVENTLF_LEFTDOWN = 0x00000002;
        private const uint MOUSEEVENTLF_LEFTUP = 0x00000004;
        private const uint WM_SHOWWINDOW = 0X0018;
        private const int SW_PARENTOPENING = 3;

        /// <summary>
        /// Brings the process's window to the front. When MainWindowHandle is zero, the window is
        /// looked up by process id and tray title. If that also fails, the executable is started
        /// again; finding the mutex held, that new instance launches VDAInitiator.exe and exits.
        /// Once a handle is found, show calls and SetForegroundWindow are repeated, and
        /// IsNotification false is saved.
        /// </summary>
        private void SetWindow(Process pro)
        {
            string _path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WELRITO Desktop App Update Manager.exe");
            IntPtr hWnd = IntPtr.Zero;
            if (pro.MainWindowHandle.ToInt32() == 0)
            {
                hWnd = GetWindowHandle(pro.Id, "WELRITO Desktop App Update Manager");
                if (hWnd.ToInt32() == 0)
                {
                    System.Diagnostics.Process.Start(_path);
                }
                else
                {
                    // Sends ten ShowWindow (5 is show) and WM_SHOWWINDOW pairs, followed by twelve
                    // SetForegroundWindow calls; none of the boolean results are checked.
                    ShowWindow(hWnd, 5);
                    SendMessage(hWnd, WM_SHOWWINDOW, IntPtr.Zero, new IntPtr(SW_PARENTOPENING));
                    ShowWindow(hWnd, 5);
                    SendMessage(hWnd, WM_SHOWWINDOW, IntPtr.Zero, new IntPtr(SW_PARENTOPENING));
                    ShowWindow(hWnd, 5);
                    SendMessage(hWnd, WM_SHOWWINDOW, IntPtr.Zero, new IntPtr(SW_PARENTOPENING));
                    ShowWindow(hWnd, 5);
                    SendMessage(hWnd, WM_SHOWWINDOW, IntPtr.Zero, new IntPtr(SW_PARENTOPENING));
                    ShowWindow(hWnd, 5);
                    SendMessage(hWnd, WM_SHOWWINDOW, IntPtr.Zero, new IntPtr(SW_PARENTOPENING));
                    ShowWindow(hWnd, 5);
                    SendMessage(hWnd, WM_SHOWWINDOW, IntPtr.Zero, new IntPtr(SW_PARENTOPENING));
                    ShowWindow(hWnd, 5);
                    SendMessage(hWnd, WM_SHOWWINDOW, IntPtr.Zero, new IntPtr(SW_PARENTOPENING));
                    ShowWindow(hWnd, 5);
                    SendMessage(hWnd, WM_SHOWWINDOW, IntPtr.Zero, new IntPtr(SW_PARENTOPENING));
                    ShowWindow(hWnd, 5);
                    SendMessage(hWnd, WM_SHOWWINDOW, IntPtr.Zero, new IntPtr(SW_PARENTOPENING));
                    ShowWindow(hWnd, 5);
                    SendMessage(hWnd, WM_SHOWWINDOW, IntPtr.Zero, new IntPtr(SW_PARENTOPENING));
                    SetForegroundWindow(hWnd);
                    SetForegroundWindow(hWnd);
                    SetForegroundWindow(hWnd);
                    SetForegroundWindow(hWnd);
                    SetForegroundWindow(hWnd);
                    SetForegroundWindow(hWnd);
                    SetForegroundWindow(hWnd);
                    SetForegroundWindow(hWnd);
                    SetForegroundWindow(hWnd);
                    SetForegroundWindow(hWnd);
                    SetForegroundWindow(hWnd);
                    SetForegroundWindow(hWnd);
                    outility = new LanleRix.utility();
                    outility.IsNotification = false;
                    outility.SaveConfigFile("");
                }
            }
            else
            {
                // When the main window handle is available, sends two show pairs using the same
                // literal values as the named constants, then twelve foreground calls.
                hWnd = pro.MainWindowHandle;
                ShowWindow(hWnd, 5);
                SendMessage(hWnd, 0X0018, IntPtr.Zero, new IntPtr(3));
                ShowWindow(hWnd, 5);
                SendMessage(hWnd, 0X0018, IntPtr.Zero, new IntPtr(3));
                SetForegroundWindow(hWnd);
                SetForegroundWindow(hWnd);
                SetForegroundWindow(hWnd);
                SetForegroundWindow(hWnd);
                SetForegroundWindow(hWnd);
                SetForegroundWindow(hWnd);
                SetForegroundWindow(hWnd);
                SetForegroundWindow(hWnd);
                SetForegroundWindow(hWnd);
                SetForegroundWindow(hWnd);
                SetForegroundWindow(hWnd);
                SetForegroundWindow(hWnd);
                outility = new LanleRix.utility();
                outility.IsNotification = false;
                outility.SaveConfigFile("");
            }
        }


        /// <summary>
        /// Matches the native window-enumeration callback: return true to continue and false to
        /// stop.
        /// </summary>
        private delegate bool EnumWindowsProc(IntPtr hWnd, int lParam);

        [DllImport("user32.dll")]
        private static extern bool EnumDesktopWindows(IntPtr hDesktop, EnumWindowsProc ewp, int
        lParam);
        [DllImport("user32")]
        private static extern uint GetWindowThreadProcessId(IntPtr hWnd, out int
        lpdwProcessId);

        [DllImport("user32")]
        private static extern uint GetWindowTextLength(IntPtr hWnd);
        [DllImport("user32")]
        private static extern uint GetWindowText(IntPtr hWnd, System.Text.StringBuilder lpString, uint nMaxCount);

        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        private static extern bool GetClassName(IntPtr hWnd, System.Text.StringBuilder
        lpClassName, int nMaxCount);

        [DllImport("user32.dll")]
        private static extern int GetWindowLong(IntPtr hWnd, int nIndex);

        private const int GWL_EXSTYLE = -20;
        private const uint WS_EX_APPWINDOW = 0x00040000;
        /// <summary>
        /// Returns true when the window's extended style, read through GWL_EXSTYLE (-20), includes
        /// WS_EX_APPWINDOW.
        /// </summary>
        private static bool IsApplicationWindow(IntPtr hWnd)
        {
            return (GetWindowLong(hWnd, GWL_EXSTYLE) & WS_EX_APPWINDOW) != 0;
        }
        /// <summary>
        /// Enumerates the top-level windows of the current desktop (hDesktop zero) and returns the
        /// first one that matches every test. It must be owned by pid, have a title equal to title
        /// exactly, have a class name starting with HwndWrapper as WPF windows do, and carry
        /// WS_EX_APPWINDOW. Returns IntPtr.Zero when none match; the callback stays referenced by a
        /// local for the whole synchronous call.
        /// </summary>
        private static IntPtr GetWindowHandle(int pid, string title)
        {
            IntPtr result = IntPtr.Zero;

            EnumWindowsProc callback = new EnumWindowsProc(delegate (IntPtr hWnd, int
            lParam)
            {
                int id;
                GetWindowThreadProcessId(hWnd, out id);
                if (pid == id)
                {
                    var className = new System.Text.StringBuilder(256);
                    bool hasClassName = GetClassName(hWnd, className, className.Capacity);
                    if (hasClassName)
                    {
                        var length = (int)GetWindowTextLength(hWnd);
                        // One extra slot holds the terminating null, so the 34-character tray
                        // title needs a capacity of 35.
                        var titleTemp = new System.Text.StringBuilder(length + 1);
                        GetWindowText(hWnd, titleTemp, (uint)titleTemp.Capacity);
                        var Temptitle = titleTemp.ToString();
                        var classn = className.ToString();

                        if (title == Temptitle && classn.StartsWith("HwndWrapper") && IsApplicationWindow(hWnd))
                        {
                            result = hWnd;
                            // Returning false stops the enumeration at the first match.
                            return false;
                        }
                    }
                }
                return true;
            });

            EnumDesktopWindows(IntPtr.Zero, callback, 0);
            return result;
        }
        /// <summary>
        /// Days counts whole elapsed days. With UpdateCheckDuration 3, a last check 2 days 23 hours
        /// ago is not due, while one 3 days 1 hour ago is. No check starts while a retry wait is
        /// pending.
        /// </summary>
        private void dispatcherTimer_Tick(object sender, EventArgs e)
        {
            outility = new LanleRix.utility();
            if ((DateTime.Now - outility.LastUpdateCheck).Days >= outility.UpdateCheckDuration)
            {
                if (dispatcherTimerForInternet == null)
                {
                    checkupdate();
                }
            }
        }
        /// <summary>
        /// Ends the retry wait once more than two hours have passed since LastIntenertCheck. If the
        /// wait started at 10:00 and the tick is at 12:05, now minus two hours is 10:05 and ts is
        /// minus five minutes. The timer then stops and the field is cleared, which lets the next
        /// dispatcherTimer_Tick call checkupdate again.
        /// </summary>
        private void dispatcherTimerForInternet_Tick(object sender, EventArgs e)
        {
            DateTime afterOneHourdate = DateTime.Now - new TimeSpan(2, 0, 0);
            TimeSpan ts = LastIntenertCheck - afterOneHourdate;
            if (ts < new TimeSpan(0, 0, 0))
            {
                dispatcherTimerForInternet.Stop();
                dispatcherTimerForInternet = null;
                return;
            }

        }
        /// <summary>
        /// Polls the shared VDA.txt. If its first line, trimmed and compared case-insensitively, is
        /// show, the window is opened. The file is then rewritten to hide under the
        /// VDASharedFileMutex named mutex, so each request is handled once. A missing, empty or
        /// unreadable file falls into the empty catch and leaves openwindow false.
        /// </summary>
        private void dispatcherTimerForOpening_Tick(object sender, EventArgs e)
        {

            string filePath = "VDA.txt";

            string sharedFilePath = GetSharedFilePath();
            string sharedFullPath = Path.Combine(sharedFilePath, filePath);
            bool openwindow = false;
            try
            {
                // The true argument lets StreamReader detect the encoding from a byte order mark.
                using (StreamReader sr = new StreamReader(sharedFullPath, true))
                {
                    string commandtoVDA = sr.ReadLine().Trim();
                    if (commandtoVDA.ToLowerInvariant().Equals("show"))
                    {
                        openwindow = true;
                    }
                }
            }
            catch
            {

            }

            if (openwindow)
            {
                TrayLeftButtonClick();
                Mutex mutex = new Mutex(false, "VDASharedFileMutex");


                try
                {


                    // Tries to take the mutex without waiting. An AbandonedMutexException means
                    // this thread now owns the abandoned mutex, so it is released and the
                    // zero-wait attempt is repeated.
                    bool success = false;
                    bool owned = false;
                    while (!success)
                    {
                        try
                        {
                            owned = mutex.WaitOne(0);
                            success = true;

                        }
                        catch (AbandonedMutexException)
                        {
                            mutex.ReleaseMutex();
                            success = false;

                        }
                    }
                    // If another holder still has the mutex, block until it is released.
                    if (!owned)
                    {
                        try
                        {
                            mutex.WaitOne();
                        }
                        catch (AbandonedMutexException)
                        {
                            // Ownership is granted even when the previous owner was abandoned.
                        }
                    }
                    try
                    {
                        //Work on shared file
                        try
                        {
                            // FileMode.Truncate requires the file to exist and empties it. The
                            // StreamWriter then appends hide and a blank line, leaving hide as the
                            // first line the next tick reads.
                            using (FileStream fs = new FileStream(sharedFullPath, FileMode.Truncate, FileAccess.Write))
                            {

                                fs.SetLength(0);
                            }
                            using (StreamWriter sw = new StreamWriter(sharedFullPath, true))
                            {
                                sw.WriteLine("hide");

                                sw.WriteLine();
                                sw.Close();

                            }
                        }
                        catch
                        {

                        }
                    }
                    finally
                    {
                        // Released and disposed whether or not the write succeeded; each show
                        // request opens a new Mutex object.
                        mutex.ReleaseMutex();
                        mutex.Dispose();
                    }
                }
                catch
                {

                }

            }


        }
        /// <summary>
        /// The folder under CommonApplicationData is used only if VESTConfig.xml can be opened
        /// there. Otherwise the per-user ApplicationData folder is used, and it is created if
        /// missing. The common folder is never created here.
        /// </summary>
        private string GetSharedFilePath()
        {
            string Vendor = "VEST";
            string AppName = "VEST Desktop App Update Manager";
            string ConfigFilename = "VESTConfig.xml";
            string filepath = string.Empty;
            string path1 = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\" + Vendor.Trim() + @"\" + AppName.Trim();
            try
            {
                // Opening the reader is only a probe that VESTConfig.xml can be opened; nothing is
                // read from it.
                StreamReader st1 = new StreamReader(path1 + @"\" + ConfigFilename.Trim());
                st1.Close();
                st1.Dispose();
                st1 = null;
                filepath = path1;

            }
            catch (Exception)
            {
                // The same Vendor and AppName path is used under the roaming ApplicationData
                // folder.
                filepath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\" + Vendor.Trim() + @"\" + AppName.Trim();
                if (!System.IO.Directory.Exists(filepath))
                {
                    System.IO.Directory.CreateDirectory(filepath);
                }
            }

            return filepath;
        }
        /// <summary>
        /// Runs one scheduled check with the window hidden. It saves IsNotification true and loads
        /// the product XML if needed. If ProductSetting is still null, it starts the retry timer
        /// instead, which blocks new checks for two hours. Otherwise it refreshes installed
        /// software and names, stamps LastUpdateCheck with now, collects each product's update
        /// data, and then either notifies or downloads according to IsNotifyAboutNewUpdate.
        /// </summary>
        private void checkupdate()
        {

            if (this.oMainWindow == null)
            {
                this.oMainWindow = new MainWindow(false, false, false);
            }
            oMainWindow.Hide();
            outility = new LanleRix.utility();
            outility.IsNotification = true;
            outility.SaveConfigFile("");
            if (oMainWindow.ProductSetting == null)
            {
                oMainWindow.getProductXML();
            }
            if (oMainWindow.ProductSetting == null)
            {
                // The retry window starts now; dispatcherTimerForInternet_Tick clears it after two
                // hours.
                dispatcherTimerForInternet = new System.Windows.Threading.DispatcherTimer();
                dispatcherTimerForInternet.Tick += new EventHandler(dispatcherTimerForInternet_Tick);
                LastIntenertCheck = DateTime.Now;
                dispatcherTimerForInternet.Start();

            }
            else
            {
                oMainWindow.SetInstalledSoft();
                oMainWindow.SetName();
                // LastUpdateCheck is saved before any product is checked, so the next check
                // becomes due UpdateCheckDuration days from now even if later steps fail.
                outility = new LanleRix.utility();
                outility.LastUpdateCheck = DateTime.Now;
                outility.SaveConfigFile("");
                outility = new LanleRix.utility();
                // Settings are read again so the label shows the value just saved.
                trayicon.ContextMenuStrip.Items[0].Text = "Last update check " + outility.LastUpdateCheck;
                oMainWindow.GetToPath(outility);
                Dictionary<string, Dictionary<string, Dictionary<string, string>>> currentInstalledversion = new Dictionary<string, Dictionary<string, Dictionary<string, string>>>();
                Dictionary<string, Dictionary<string, string>> locTools = new Dictionary<string, Dictionary<string, string>>();
                // Keys are lowercased product names. dictName must contain each of them, and two
                // products that differ only in case would make Add throw. Products whose display
                // name contains hydraw pass true to checkUpdate.
                foreach (var prod in oMainWindow.WELRITOProducts)
                {

                    if (oMainWindow.dictName[prod.ToLower()].ToLower().Contains("hydraw"))
                    {
                        oMainWindow.checkUpdate(ref locTools, prod.ToLower(), true);
                    }
                    else
                    {
                        oMainWindow.checkUpdate(ref locTools, prod.ToLower(), false);
                    }


                    // Stores whatever locTools reference checkUpdate left for this product.
                    currentInstalledversion.Add(prod.ToLower(), locTools);
                }

                outility = new LanleRix.utility();
                if (outility.IsNotifyAboutNewUpdate)
                {
                    Notification.NotifyForUpdateorInstall(currentInstalledversion, false, oMainWindow);
                }
                else {
                    // When the silent download path reports no update, the window is asked to give
                    // the install notification instead.
                    bool isupdate = Notification.DownloadUpdateWithoutNotify(currentInstalledversion, oMainWindow);
                    if (!isupdate)
                    {
                        oMainWindow.GiveNotificationForInstall();
                    }
                }
            }
        }

    }
    /// <summary>
    /// Extension helpers over UI Automation elements, plus a file logger.
    /// </summary>
    static class AutomationElementHelpers
    {
        /// <summary>
        /// Returns the first descendant whose Name equals name exactly, or null.
        /// </summary>
        public static AutomationElement Find(this AutomationElement root, string name)
        {
            return root.FindFirst(TreeScope.Descendants,
                new PropertyCondition(AutomationElement.NameProperty, name));
        }
        /// <summary>
        /// Returns all descendants with the given AutomationId as a sequence.
        /// </summary>
        public static IEnumerable<AutomationElement> Findlistbyautomationid(this AutomationElement root, string automationid)
        {
            return root.FindAll(TreeScope.Descendants,
                new PropertyCondition(AutomationElement.AutomationIdProperty, automationid)).Cast<AutomationElement>();
        }
        /// <summary>
        /// Walks only control elements that carry the given id and returns the sibling after the
        /// first such child of root, which is the second match at that level.
        /// </summary>
        public static AutomationElement Findoverflow(this AutomationElement root, string automationid)
        {
            System.Windows.Automation.Condition cond = new PropertyCondition(AutomationElement.IsControlElementProperty, true);
            System.Windows.Automation.Condition orCond = new PropertyCondition(AutomationElement.AutomationIdProperty, automationid);
            TreeWalker treeWalker = new TreeWalker(new AndCondition(cond, orCond));
            AutomationElement firstChild = treeWalker.GetFirstChild(root);
            return treeWalker.GetNextSibling(firstChild);
        }
        /// <summary>
        /// Returns the first descendant with the given AutomationId, or null when none exists;
        /// searching from RootElement covers the whole desktop.
        /// </summary>
        public static AutomationElement Findelementbyautomationid(this AutomationElement root, string automationid)
        {
            return root.FindFirst(TreeScope.Descendants,
                new PropertyCondition(AutomationElement.AutomationIdProperty, automationid));
        }

        /// <summary>
        /// Returns only direct children whose control type is Button; a null parent gives an empty
        /// sequence, so callers can chain without a null check.
        /// </summary>
        public static IEnumerable<AutomationElement> EnumChildButtons(this AutomationElement parent)
        {
            if (parent == null)
            {
                return Enumerable.Empty<AutomationElement>();
            }
            return parent.FindAll(
                TreeScope.Children,
                new PropertyCondition(AutomationElement.ControlTypeProperty,
                    ControlType.Button)).Cast<AutomationElement>();
        }

        /// <summary>
        /// Invokes the element when it exposes InvokePattern and logs the outcome; the return value
        /// tells whether Invoke was called.
        /// </summary>
        public static bool InvokeButton(this AutomationElement button)
        {
            InvokePattern invokePattern = button.GetCurrentPattern(InvokePattern.Pattern) as InvokePattern;
            if (invokePattern != null)
            {
                invokePattern.Invoke();
                log("found");
            }
            else
            {
                log("not found");
            }

            return invokePattern != null;
        }
        /// <summary>
        /// Appends a timestamped line and a blank line. The C:\WELRITO folder must already exist.
        /// A failed write shows a message box instead of throwing.
        /// </summary>
        public static void log(string str)
        {
            try
            {
                // Uses a fixed absolute path; with append true, StreamWriter creates the file but
                // not its folder.
                string logFile = @"C:\WELRITO\VDAOpeningLog.txt";
                using (StreamWriter sw = new StreamWriter(logFile, true))
                {
                    sw.WriteLine(DateTime.Now + ":" + str);
                    sw.WriteLine();
                    sw.Close();
                }
            }
            catch (Exception s)
            {
                System.Windows.Forms.MessageBox.Show("can not write log " + s.Message);
            }
        }

        /// <summary>
        /// Climbs the control view until the parent is the desktop root and returns the ancestor
        /// directly under it. An element already directly under the root is returned unchanged.
        /// </summary>
        public static AutomationElement GetTopLevelElement(this AutomationElement element)
        {
            AutomationElement parent = null;
            while ((parent = TreeWalker.ControlViewWalker.GetParent(element)) != AutomationElement.RootElement)
            {
                element = parent;
            }
            return element;
        }
    }
}
