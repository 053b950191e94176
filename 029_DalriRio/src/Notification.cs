/*
 * Picks one update per product group from a nested dictionary of products, groups and updates,
 * then either acts on it silently or announces it with a Windows toast. For each group that has
 * entries, the entries are walked in reverse of their enumeration order, and the first one is
 * chosen whose executable under the window's topath folder is absent (download) or present
 * (install). The silent methods hide the window, save the utility config with IsNotification true,
 * and then call ClickProduct and Clickupdate. The notify method builds a toast for the chosen
 * update whose buttons carry an action, productname and updateid. One shared activation handler
 * parses those arguments back and drives the window on the UI thread. The static fields are shared
 * by every call.
 */
using Microsoft.Toolkit.Uwp.Notifications;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;

namespace DalriRio
{
    class Notification
    {
        /// <summary>
        /// Every method that saves config replaces this with a new instance, so it only ever holds
        /// the most recent one.
        /// </summary>
        static LanleRix.utility outility = null;
        /// <summary>
        /// Holds the delegate currently subscribed to OnActivated so that the next call can
        /// unsubscribe it.
        /// </summary>
        static OnActivated activationHandler = null;
        /// <summary>
        /// Returns true if at least one group had an update whose .exe is missing, and clicks only
        /// the first such update per group. An empty dictionary, or one where every group is empty,
        /// returns false but still hides the window and saves config.
        /// </summary>
        public static bool DownloadUpdateWithoutNotify(Dictionary<string, Dictionary<string, Dictionary<string, string>>> updatedict, MainWindow oMainWindow)
        {
            oMainWindow.Hide();
            outility = new LanleRix.utility();
            outility.IsNotification = true;
            outility.SaveConfigFile("");

            bool Updateisavilable = false;
            foreach (var item in updatedict)
            {
                foreach (var item1 in item.Value)
                {
                    if (item1.Value.Count != 0)
                    {
                        // Enumerable.Reverse buffers the entries and yields them last-to-first, so
                        // the most recently enumerated entry is tried first.
                        var latestupdateindex = item1.Value.Reverse();
                        foreach (var item11 in latestupdateindex)
                        {
                            // Substring strips the outer parentheses. A value shorter than two
                            // characters throws ArgumentOutOfRangeException.
                            var comment = Regex.Split(item11.Value.Substring(1, item11.Value.Length - 2), @"\)\((?=\w+=)");
                            // Each value is expected to look like "(UpdateID=7)(Comment=text)":
                            // splitting between ")(" and the next "Key=" gives "UpdateID=7" and
                            // "Comment=text", and each becomes one key/value pair at its first '=',
                            // so a value may hold parentheses and '='.
                            var commentwithUpdateid = comment.Select(part => part.Split(new[] { '=' }, 2)).ToDictionary(s => s[0], s => s[1]);
                            if (!File.Exists(oMainWindow.topath + "\\" + item11.Key + ".exe"))
                            {
                                // The indexer throws KeyNotFoundException if the value has no
                                // UpdateID part.
                                string updateid = commentwithUpdateid["UpdateID"];
                                Updateisavilable = true;
                                // The product key is lowercased here but passed unchanged to the
                                // toast in NotifyForUpdateorInstall.
                                oMainWindow.ClickProduct(item.Key.ToLower());
                                oMainWindow.Clickupdate(updateid);
                                // The break ends only this group's scan; the outer loops go on to
                                // the remaining groups and products.
                                break;
                            }
                        }
                    }
                    
                }
            }
            return Updateisavilable;
        }

        /// <summary>
        /// Mirrors DownloadUpdateWithoutNotify, but selects the first update whose .exe already
        /// exists and reports nothing back.
        /// </summary>
        public static void InstallUpdateWithoutNotify(Dictionary<string, Dictionary<string, Dictionary<string, string>>> updatedict, MainWindow oMainWindow)
        {
            oMainWindow.Hide();
            outility = new LanleRix.utility();
            outility.IsNotification = true;
            outility.SaveConfigFile("");

            foreach (var item in updatedict)
            {
                foreach (var item1 in item.Value)
                {
                    if (item1.Value.Count != 0)
                    {
                        var latestupdateindex = item1.Value.Reverse();
                        foreach (var item11 in latestupdateindex)
                        {
                            var comment = Regex.Split(item11.Value.Substring(1, item11.Value.Length - 2), @"\)\((?=\w+=)");
                            var commentwithUpdateid = comment.Select(part => part.Split(new[] { '=' }, 2)).ToDictionary(s => s[0], s => s[1]);
                            if (File.Exists(oMainWindow.topath + "\\" + item11.Key + ".exe"))
                            {
                                var updateid = commentwithUpdateid["UpdateID"];
                                oMainWindow.ClickProduct(item.Key.ToLower());
                                oMainWindow.Clickupdate(updateid);
                                break;
                            }
                        }
                    }
                }
                
            }
        }

        /// <summary>
        /// Comment and UpdateID are read before the file check. An entry missing either key
        /// therefore throws even if it would have been skipped.
        /// </summary>
        public static void NotifyForUpdateorInstall(Dictionary<string, Dictionary<string, Dictionary<string, string>>> updatedict, bool Isinstall, MainWindow oMainWindow)
        {
            var current = AppDomain.CurrentDomain.BaseDirectory; //get the path for executable
            foreach (var item in updatedict.Keys)
            {
                foreach (var item1 in updatedict[item])
                {
                    if (item1.Value.Count != 0)
                    {
                        var latestupdateindex = item1.Value.Reverse();
                        foreach (var item11 in latestupdateindex)
                        {
                            var comment = Regex.Split(item11.Value.Substring(1, item11.Value.Length - 2), @"\)\((?=\w+=)");
                            var commentwithUpdateid = comment.Select(part => part.Split(new[] { '=' }, 2)).ToDictionary(s => s[0], s => s[1]);
                            string updatename = oMainWindow.GetUpdateNameWithOutDash(item11.Key);
                            var scomment = commentwithUpdateid["Comment"];
                            string updateid = commentwithUpdateid["UpdateID"];
                            // With a base directory of D:\App\ and product Foo, this gives
                            // D:\App\Image Resource\foo.ico. The result relies on BaseDirectory
                            // ending in a separator.
                            string image = String.Format("{0}Image Resource\\" + item.ToLower() + ".ico", Path.GetFullPath(current));
                            if (Isinstall)
                            {
                                if (File.Exists(oMainWindow.topath + "\\" + item11.Key + ".exe"))
                                {
                                    // ComDownloadandInstall is always false from this method, so
                                    // the toast offers Install or Update depending on Isinstall.
                                    GiveNotificationForupdateorInstall(updatename, scomment, image, item, updateid, Isinstall, false, oMainWindow);
                                    break;
                                }
                            }
                            else
                            {
                                if (!File.Exists(oMainWindow.topath + "\\" + item11.Key + ".exe"))
                                {
                                    GiveNotificationForupdateorInstall(updatename, scomment, image, item, updateid, Isinstall, false, oMainWindow);
                                    break;
                                }
                            }
                        }
                    }
                    
                }
            }
        }
        /// <summary>
        /// Shows one toast, then re-subscribes the shared activation handler with this call's
        /// window.
        /// </summary>
        public static void GiveNotificationForupdateorInstall(string title, string content, string image, string productname, string updateid, bool Isinstall, bool ComDownloadandInstall, MainWindow oMainWindow)
        {

            var toast = new ToastContentBuilder()
                 .AddArgument("action", "open")
                .AddArgument("productname", productname)
                .AddAppLogoOverride(new Uri(image), ToastGenericAppLogoCrop.Default);
            // When ComDownloadandInstall is true it takes precedence over Isinstall, and the toast
            // gets no Install or Update button.
            if (ComDownloadandInstall)
            {
                toast.AddText(title + " Downloaded and Installed successfully.");
            }
            else
            {
                if (Isinstall)
                {
                   toast.AddText("New update is Downloaded and Ready to Install.");
                     toast.AddText(title); ;
                    toast.AddButton(new ToastButton().SetContent("Install").AddArgument("action", "install").AddArgument("updateid", updateid).SetBackgroundActivation());
                }
                else
                {
                    toast.AddText(title); ;
                    toast.AddText(content);
                    toast.AddButton(new ToastButton().SetContent("Update").AddArgument("action", "update").AddArgument("updateid", updateid).SetBackgroundActivation());
                }
            }
            // Details is added in all three cases.
            toast.AddButton(new ToastButton().SetContent("Details").AddArgument("action", "details").AddArgument("updateid", updateid).SetBackgroundActivation());
            toast.Show();

            // Blocks the calling thread for one second per toast, so notifying for n groups takes
            // at least n seconds.
            System.Threading.Thread.Sleep(1000);
            // Each call replaces the previous handler on the shared OnActivated event, so one
            // toast click runs a single handler with the latest window reference.
            if (activationHandler != null)
                ToastNotificationManagerCompat.OnActivated -= activationHandler;
            // The lambda captures oMainWindow. A click on any earlier toast is therefore handled
            // against the window from the latest call.
            activationHandler = (toastArgs) =>
            {
                // Toast-level arguments added through the builder also apply to its buttons.
                // Button clicks therefore carry productname, and each button's own action replaces
                // open.
                string arguments = ToastArguments.Parse(toastArgs.Argument).ToString();

                string[] argslist = arguments.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                // The split uses no limit, so a value containing '=' keeps only its first segment.
                // A repeated key or a part without '=' makes ToDictionary or s[1] throw.
                var argsdetail = argslist.Select(item => item.Split('=')).ToDictionary(s => s[0], s => s[1]);
                if (argsdetail["action"] == "open")
                {
                    // OnActivated is raised off the UI thread, so all window work is marshalled
                    // through the dispatcher.
                    Application.Current.Dispatcher.Invoke(() =>
                    {
                        oMainWindow.Show();
                        // Activation saves config with IsNotification false before the window is
                        // used, the opposite of the silent methods.
                        outility = new LanleRix.utility();
                        outility.IsNotification = false;
                        outility.SaveConfigFile("");
                        oMainWindow.ClickProduct(argsdetail["productname"]);
                    });
                }
                else if (argsdetail["action"] == "update")
                {
                    // Update and install perform the same steps; only the updateid argument
                    // distinguishes the target.
                    Application.Current.Dispatcher.Invoke(() =>
                    {
                        oMainWindow.Show();
                        outility = new LanleRix.utility();
                        outility.IsNotification = false;
                        outility.SaveConfigFile("");
                        oMainWindow.ClickProduct(argsdetail["productname"]);
                        oMainWindow.Clickupdate(argsdetail["updateid"]);
                    });
                }
                else if (argsdetail["action"] == "install")
                {
                    Application.Current.Dispatcher.Invoke(() =>
                    {
                        oMainWindow.Show();
                        outility = new LanleRix.utility();
                        outility.IsNotification = false;
                        outility.SaveConfigFile("");
                        oMainWindow.ClickProduct(argsdetail["productname"]);
                        oMainWindow.Clickupdate(argsdetail["updateid"]);
                    });
                }
                else if (argsdetail["action"] == "details")
                {

                    // Details does the same as open: it shows the window and selects the product
                    // without clicking an update.
                    Application.Current.Dispatcher.Invoke(() =>
                    {
                        oMainWindow.Show();
                        outility = new LanleRix.utility();
                        outility.IsNotification = false;
                        outility.SaveConfigFile("");
                        oMainWindow.ClickProduct(argsdetail["productname"]);
                    });
                }
                // An unrecognised action does nothing. A missing action key has already thrown at
                // the first comparison.
                return;
            };
            // Subscription happens only after the toast is shown and the one-second wait, so a
            // click during that wait goes to the previous handler, if any.
            ToastNotificationManagerCompat.OnActivated += activationHandler;
        }
    }
}
