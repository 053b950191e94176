using System;
using System.Linq;
using System.Threading;
using System.Windows;

using System.IO;
using System.Diagnostics;

namespace VDAInitiator
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {        
        /// <summary>
        /// Held in a static field so the named mutex stays owned for the rest of the process
        /// instead of being left to the collector.
        /// </summary>
        private static Mutex myMutex; //as the name says, this is to ensure once instance of VDA is running.


        private void Application_Startup(object sender, StartupEventArgs e)
        {
            Loading ld = new Loading();
            ld.Show();

            bool displayMutex = false;
            // The out flag is true only when this call created the mutex, which means no other
            // instance holds it.
            myMutex = new Mutex(true, "VDAInitiatorMUTEX", out displayMutex);
            if (displayMutex) // means App is not running from its own instance.
            {
                // Constructing without initial ownership leaves taking the lock to the blocking
                // wait below.
                Mutex sharedFileMutex = new Mutex(false, "VDASharedFileMutex");
                try
                {
                    //waiting for the Mutext to be available
                    bool result = false;
                    while (!result)
                    {
                        try
                        {
                            // A zero timeout returns at once; the result is then overwritten, so
                            // the loop ends on the first call that does not throw.
                            result = sharedFileMutex.WaitOne(0);
                            if (result) sharedFileMutex.ReleaseMutex();
                            result = true; // if no exception, than success
                        }
                        catch (AbandonedMutexException)
                        {
                            // Mutex abandoned by another process, retrying.
                            sharedFileMutex.ReleaseMutex();
                            result = false;
                        }
                    }

                    //now we process the active mutex
                    try
                    {
                        sharedFileMutex.WaitOne();
                    }
                    catch (AbandonedMutexException)
                    {
                        // Ownership is granted even when the previous owner was abandoned.
                    }

                    // The inner catch swallows file errors so the finally below still releases the
                    // lock exactly once.
                    try
                    {
                        try
                        {
                            string strFile = @"VDA.txt";
                            string sSharedDataPath = GetSharedFilePath();                       
                            string strPath = Path.Combine(sSharedDataPath, strFile);

                            //Clear the file content.
                            try
                            {
                                // Truncate throws when the file does not exist yet, which the
                                // empty catch absorbs before the append below creates it.
                                using (FileStream fs = new FileStream(strPath, FileMode.Truncate, FileAccess.Write))
                                { 
                                    fs.SetLength(0);            
                                }
                            }
                            catch
                            {
                                // ignored
                            }

                            //write into the file.
                            using (StreamWriter sw = new StreamWriter(strPath, true))
                            {
                                // The reader is expected to pick up this command line followed by
                                // a blank line.
                                sw.WriteLine("show");
                                sw.WriteLine();
                                sw.Close();
                            }
                        }
                        catch
                        {
                            // ignored
                        }
                    }
                    finally
                    {
                        // this will ensure we will reset it back even if an error has occured
                        sharedFileMutex.ReleaseMutex();
                        sharedFileMutex.Dispose();
                    }
                }
                catch (Exception) { }
            }

            // Kill ends the process at once, skipping normal shutdown, so the spinner and the
            // StartupUri window never linger.
            Process.GetCurrentProcess().Kill();
        }

        /// <summary>
        /// Created for setting which shared folder path to use
        /// </summary>
        /// <returns></returns>
        private static string GetSharedFilePath()
        {            
            // specified & static paths
            string CompanyName = "VEST";
            string ApplicationName = "VEST Desktop App Update Manager";
            string ConfigFilename = "VESTConfig.xml";
            string result = string.Empty;

            // let's try the original program data folder
            string path1 = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + @"\" + CompanyName.Trim() + @"\" + ApplicationName.Trim();
            try
            {
                // Opening the config file only tests that it exists and is readable; any failure
                // falls back to the per-user folder.
                StreamReader sr = new StreamReader(path1 + @"\" + ConfigFilename.Trim());
                sr.Close();
                sr.Dispose();
                sr = null;

                result = path1;
            }
            catch (Exception)
            {
                // else go for the appdata folder
                path1 = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\" + CompanyName.Trim() + @"\" + ApplicationName.Trim();
                if (!Directory.Exists(path1))
                {
                    // Created so the shared file can be written even on first run.
                    Directory.CreateDirectory(path1);
                }

                result = path1;
            }            

            return result;
        }


    }
}
