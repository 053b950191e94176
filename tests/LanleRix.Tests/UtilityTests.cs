/*
 * Exercises the settings class utility against real files. Each test gets a fresh per-user config
 * folder through XDG_CONFIG_HOME, builds one or more instances, and checks what they read and
 * write. A new instance reads the machine-wide file when one exists and otherwise the per-user
 * file, writing built-in defaults there on first run; SaveConfigFile writes back to the file that
 * was read, or to a path it is given. Dispose removes the machine-wide file and the temporary
 * folder so no test sees another's files.
 */
using System;
using System.IO;
using LanleRix;
using Xunit;

namespace LanleRix.Tests
{
    // The settings live under %AppData% (XDG_CONFIG_HOME under Mono, pointed here at a fresh folder)
    // unless a machine-wide copy sits under %ProgramData% (/usr/share under Mono).
    public class UtilityTests : IDisposable
    {
        /// <summary>
        /// A new folder per test-class instance; since xUnit builds one instance per test, each
        /// test starts with an empty per-user settings location.
        /// </summary>
        readonly string appData = Path.Combine(Path.GetTempPath(), "LanleRixTests" + Guid.NewGuid().ToString("N"));
        readonly string userFile;
        /// <summary>
        /// Resolved without the override, so every test shares this path; it is machine state and
        /// must be absent when a test starts.
        /// </summary>
        readonly string commonFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "VEST", "VEST Desktop App Update Manager", "VESTConfig.xml");

        public UtilityTests()
        {
            // Must come before the ApplicationData lookup below, which follows XDG_CONFIG_HOME
            // under Mono; the assertion after it stops the test early if that lookup does not land
            // in the fresh folder.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData);
            userFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VEST", "VEST Desktop App Update Manager", "VESTConfig.xml");
            Assert.StartsWith(appData, userFile);
            Assert.False(File.Exists(commonFile), "no machine-wide settings before the test");
        }

        public void Dispose()
        {
            if (File.Exists(commonFile)) File.Delete(commonFile);
            var commonFolder = Path.GetDirectoryName(commonFile);
            // Deletes the settings folder and then its parent only when each is empty, so anything
            // else kept there stays.
            foreach (var folder in new[] { commonFolder, Path.GetDirectoryName(commonFolder) })
                if (Directory.Exists(folder) && Directory.GetFileSystemEntries(folder).Length == 0) Directory.Delete(folder);
            if (Directory.Exists(appData)) Directory.Delete(appData, true);
        }

        [Fact]
        public void FirstRunWritesAndReadsTheBuiltInDefaults()
        {
            var settings = new utility();

            Assert.True(File.Exists(userFile));
            Assert.True(settings.IsCheckUpdate);
            Assert.True(settings.IsNotifyAboutNewUpdate);
            Assert.Equal(7, settings.UpdateCheckDuration);
            Assert.False(settings.IsUseProxy);
            // MinValue is what an instance reports when it has never checked.
            Assert.Equal(DateTime.MinValue, settings.LastUpdateCheck);
        }

        [Fact]
        public void SavedSettingsAreReadBackByTheNextInstance()
        {
            var checkedAt = new DateTime(2024, 3, 5, 14, 30, 0);
            var settings = new utility();
            settings.IsUseProxy = true;
            settings.ProxyAddress = "127.0.0.1";
            settings.ProxyPort = "3128";
            settings.IsEnableAuth = true;
            settings.AuthUserName = "tester";
            settings.UpdateCheckDuration = 30;
            settings.UpdateSavePath = appData;
            settings.IsInstallUpdateAuto = true;
            settings.LastUpdateCheck = checkedAt;
            // Until this call the values exist only in memory; the second instance below reads
            // them back from disk.
            settings.SaveConfigFile();

            var reread = new utility();
            Assert.True(reread.IsUseProxy);
            Assert.Equal("127.0.0.1", reread.ProxyAddress);
            Assert.Equal("3128", reread.ProxyPort);
            Assert.True(reread.IsEnableAuth);
            Assert.Equal("tester", reread.AuthUserName);
            Assert.Equal(30, reread.UpdateCheckDuration);
            Assert.Equal(appData, reread.UpdateSavePath);
            Assert.True(reread.IsInstallUpdateAuto);
            Assert.Equal(checkedAt, reread.LastUpdateCheck);
        }

        [Fact]
        public void UnreadableFileGivesPlainDefaultsAndABadDateReadsAsNeverChecked()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(userFile));
            // Truncated XML that cannot be parsed gives the type defaults (false and 0), not the
            // first-run values of true and 7.
            File.WriteAllText(userFile, "<VestConfig><IsCheckUpdate>maybe</IsCheckUpdate>");
            var settings = new utility();
            Assert.False(settings.IsCheckUpdate);
            Assert.Equal(0, settings.UpdateCheckDuration);

            // A well-formed file with an unparsable date makes LastUpdateCheck read as MinValue,
            // the same as never checked.
            File.WriteAllText(userFile, "<VestConfig><LastUpdateCheck>not a date</LastUpdateCheck></VestConfig>");
            Assert.Equal(DateTime.MinValue, new utility().LastUpdateCheck);
        }

        [Fact]
        public void MachineWideFileIsUsedAndSavedToWhenPresent()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(commonFile));
            // Only one setting is present; the instance must read it from here rather than create
            // a per-user file.
            File.WriteAllText(commonFile, "<VestConfig><UpdateCheckDuration>14</UpdateCheckDuration></VestConfig>");

            var settings = new utility();
            Assert.Equal(14, settings.UpdateCheckDuration);
            settings.UpdateCheckDuration = 21;
            settings.SaveConfigFile();

            Assert.Contains("<UpdateCheckDuration>21</UpdateCheckDuration>", File.ReadAllText(commonFile));
            // Confirms the save went only to the machine-wide file and no per-user copy was made.
            Assert.False(File.Exists(userFile));
        }

        [Fact]
        public void SaveWritesToTheGivenPathAndReportsAFileItCannotWrite()
        {
            var settings = new utility();
            settings.UpdateCheckDuration = 21;
            var given = Path.Combine(appData, "chosen.xml");

            Assert.True(settings.SaveConfigFile(given));
            Assert.Contains("<UpdateCheckDuration>21</UpdateCheckDuration>", File.ReadAllText(given));
            // The per-user file written at construction keeps its old value; saving to a given
            // path does not touch it.
            Assert.DoesNotContain("<UpdateCheckDuration>21</UpdateCheckDuration>", File.ReadAllText(userFile));
            // A directory cannot be written as a file, so the call answers false.
            Assert.False(settings.SaveConfigFile(appData));
        }
    }
}
