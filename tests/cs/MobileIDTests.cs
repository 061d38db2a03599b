/*
 * Tests frmMobileID's start-up steps by calling its private methods, and by reading and setting
 * its private fields through reflection. The logon dialog and message boxes are answered by
 * handlers queued on FormDriver before each call. Each test gets its own form and temp folder, and
 * both are disposed afterwards. Files beside the assemblies that a test changes (LastUsername.txt,
 * a device settings file under FIO, the server update folder under MU) are put back or deleted in
 * finally. The update tests stage a changed file, answer the update questions and, in the last
 * case, run the installer, which starts the program again.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using MobileID;
using Xunit;

namespace Tests
{
    /// <summary>
    /// The program MobileID: start (update check, logon, device settings from the server) through
    /// frmMobileID's own private methods, with the server stand-in that test.sh starts.
    /// </summary>
    public class MobileIDTests : IDisposable
    {
        /// <summary>
        /// Only non-public instance members match. A public, static or misspelt name gives null and
        /// then a NullReferenceException.
        /// </summary>
        private const BindingFlags ANY = BindingFlags.NonPublic | BindingFlags.Instance;
        private static readonly string BIN = Path.GetDirectoryName(typeof(frmMobileID).Assembly.Location);
        /// <summary>
        /// A fresh form per test, since xUnit builds a new instance for each one; Dispose disposes
        /// it.
        /// </summary>
        private readonly frmMobileID m_oForm = new frmMobileID();
        /// <summary>
        /// Unique per instance and used only as the program folder in the update tests; Dispose
        /// removes it if it was created.
        /// </summary>
        private readonly string m_sTemp = Path.Combine(Path.GetTempPath(), "MobileIDTests" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            FormDriver.Reset();
            m_oForm.Dispose();
            if (Directory.Exists(m_sTemp)) Directory.Delete(m_sTemp, true);
        }

        private object Field(frmMobileID oForm, string sName) { return typeof(frmMobileID).GetField(sName, ANY).GetValue(oForm); }
        private object Field(string sName) { return Field(m_oForm, sName); }
        private void SetField(string sName, object oValue) { typeof(frmMobileID).GetField(sName, ANY).SetValue(m_oForm, oValue); }
        /// <summary>
        /// Invoke copies ref parameter values back into oArgs, which is how CheckForUpdates reads
        /// bExitApp.
        /// </summary>
        private static object Call(frmMobileID oForm, string sName, params object[] oArgs) { return typeof(frmMobileID).GetMethod(sName, ANY).Invoke(oForm, oArgs); }

        private static void Logon(string sUserName, string sPassword)
        {
            // Queued before StartUp, which shows the Logon dialog; the handler fills both boxes
            // and presses OK.
            FormDriver.WhenShown("Logon", f =>
            {
                FormDriver.Find<TextBox>(f, "txtUserName").Text = sUserName;
                FormDriver.Find<TextBox>(f, "txtPassword").Text = sPassword;
                FormDriver.Find<Button>(f, "btnOK").PerformClick();
            });
        }

        /// <summary>Runs sTest; the saved last user name is put back after.</summary>
        private static void KeepingLastUsername(Action oTest)
        {
            string sFile = Path.Combine(BIN, "LastUsername.txt");
            // null marks that no file existed, so finally deletes the one the test created instead
            // of writing it back.
            string sSaved = File.Exists(sFile) ? File.ReadAllText(sFile) : null;
            try { oTest(); }
            finally { if (sSaved == null) File.Delete(sFile); else File.WriteAllText(sFile, sSaved); }
        }

        /// <summary>Reads the server's settings for a test device whose settings file holds sSettings.</summary>
        private int ReadServerSettings(string sSettings)
        {
            string sFile = Path.Combine(BIN, "FIO", "MobileID.cfg.TESTDEVICE");
            // Local settings load first and the device id is overwritten afterwards, so the device
            // read uses TESTDEVICE whatever the local settings held.
            Call(m_oForm, "ReadLocalSettings");
            SetField("m_sDeviceId", "TESTDEVICE");
            // null writes nothing, which covers the no-file case. File.Delete in finally does
            // nothing when the file is absent.
            if (sSettings != null) File.WriteAllText(sFile, sSettings);
            // Invoke returns the int boxed, so it is unboxed here. The file is removed whether the
            // read returns or throws.
            try { return (int)Call(m_oForm, "ReadServerSettingsDeviceSpecific"); }
            finally { File.Delete(sFile); }
        }

        [Fact]
        public void StartLogsOnWithTheSampleDevicesSettingsAndTheNextLogonShowsTheLastUser()
        {
            KeepingLastUsername(() =>
            {
                Logon("officer", "badge123");
                // 0 means start-up completed after the logon above. The title then carries the
                // user name, and the fingers come from the sample device's server settings.
                Assert.Equal(0, Call(m_oForm, "StartUp"));
                Assert.Equal("MobileID - officer", m_oForm.Text);
                Assert.Equal(new[] { "RI", "LI" }, (string[])Field("m_sFingers"));

                string sShown = null;
                // A second form's logon should show officer already filled in; the handler records
                // it and cancels.
                FormDriver.WhenShown("Logon", f =>
                {
                    sShown = FormDriver.Find<TextBox>(f, "txtUserName").Text;
                    FormDriver.Find<Button>(f, "btnCancel").PerformClick();
                });
                // oMessage gives the text of the answered message and is read after StartUp
                // returns.
                var oMessage = FormDriver.AnswerMessage("MobileID", DialogResult.OK);
                using (frmMobileID oNext = new frmMobileID())
                    Assert.Equal(1, Call(oNext, "StartUp"));
                Assert.Equal("officer", sShown);
                Assert.Equal("Logon cancelled.", oMessage());
            });
        }

        [Fact]
        public void TheServersRememberLastUsernameFalseLeavesTheLastUsernameAsItWas()
        {
            string sServerFile = Path.Combine(BIN, "FIO", "MobileID.cfg.MC75SN0042");
            // Read before the change so that finally can restore this device's server settings.
            string sSaved = File.ReadAllText(sServerFile);
            KeepingLastUsername(() =>
            {
                File.WriteAllText(Path.Combine(BIN, "LastUsername.txt"), "officer");
                // Only this setting is flipped. With it FALSE, logging on as clerk must leave
                // officer in LastUsername.txt.
                File.WriteAllText(sServerFile, sSaved.Replace("Remember Last Username = TRUE", "Remember Last Username = FALSE"));
                try
                {
                    Logon("clerk", "records1");
                    Assert.Equal(0, Call(m_oForm, "StartUp"));
                }
                finally { File.WriteAllText(sServerFile, sSaved); }
                Assert.Equal("officer", File.ReadAllText(Path.Combine(BIN, "LastUsername.txt")));
            });
        }

        [Fact]
        public void TrainingLogonShowsTheMessageAndSkipsTheServerSettings()
        {
            KeepingLastUsername(() =>
            {
                Logon("train", "train");
                // Queued before StartUp. Training mode must show this message, and the finger
                // count must stay at 10, the value kept when no server settings are read.
                var oMessage = FormDriver.AnswerMessage("MobileID", DialogResult.OK);
                Assert.Equal(0, Call(m_oForm, "StartUp"));
                Assert.StartsWith("You are entering training mode.", oMessage());
                Assert.Equal("MobileID - train", m_oForm.Text);
                Assert.Equal(10, Field("m_iNumFingers"));
            });
        }

        [Fact]
        public void ServerSettingsOfTheDeviceChangeTheFormsSettings()
        {
            // Lines end in a bare newline. Allowed Fingers fills m_sLimitedFingers, Fingers sets
            // m_sFingers and its count of 1, and one ResponsePollInterval sets both the medium and
            // the long interval.
            Assert.Equal(0, ReadServerSettings("Allowed Fingers = RI,LI\nFingers = RT\nFP Quality Threshold = 4\nResponsePollInterval = 45000\nNo Password = yes\n"));
            Assert.Equal(new[] { "RI", "LI" }, (string[])Field("m_sLimitedFingers"));
            Assert.Equal(new[] { "RT" }, (string[])Field("m_sFingers"));
            Assert.Equal(1, Field("m_iNumFingers"));
            Assert.Equal(4, Field("m_iFPQualityThreshold"));
            Assert.Equal(45000L, Field("m_lMediumPollInterval"));
            Assert.Equal(45000L, Field("m_lLongPollInterval"));
            Assert.True((bool)Field("m_bNoPassword"));
            // No MobileID_TESTDEVICE.temp may be left beside the assemblies after the read.
            Assert.False(File.Exists(Path.Combine(BIN, "MobileID_TESTDEVICE.temp")));
        }

        [Fact]
        public void APollIntervalOutOfRangeIsIgnoredAndANonNumericThresholdGivesItsDefault()
        {
            // Preset to 7, so a result of 1 shows that the non-numeric value reset the threshold
            // to its default rather than leaving it unchanged.
            SetField("m_iFPQualityThreshold", 7);
            Assert.Equal(0, ReadServerSettings("ResponsePollInterval = 500\nFP Quality Threshold = high\n"));
            // 500 is rejected, so the medium interval stays at 5000.
            Assert.Equal(5000L, Field("m_lMediumPollInterval"));
            Assert.Equal(1, Field("m_iFPQualityThreshold"));
        }

        [Fact]
        public void NoSettingsFileForTheDeviceKeepsTheDefaults()
        {
            // With no file, the read still returns 0, and the finger count and password flag keep
            // their defaults.
            Assert.Equal(0, ReadServerSettings(null));
            Assert.Equal(10, Field("m_iNumFingers"));
            Assert.False((bool)Field("m_bNoPassword"));
        }

        /// <summary>
        /// The server's application folder MU/MobileIDTest holds Update.txt "new"; the program's
        /// folder (a temp folder) holds "old" and app.sh, the program to start again. Queue the
        /// answers to the messages first.
        /// </summary>
        private int CheckForUpdates(ref bool bExitApp)
        {
            // Server application folder for m_sMUAppName, created here and deleted in finally.
            // m_sTemp serves as the program's own folder and is removed in Dispose.
            string sServerApp = Path.Combine(BIN, "MU", "MobileIDTest");
            Directory.CreateDirectory(sServerApp);
            Directory.CreateDirectory(m_sTemp);
            // The contents differ, so Update.txt counts as changed between the server and program
            // folders.
            File.WriteAllText(Path.Combine(sServerApp, "Update.txt"), "new");
            File.WriteAllText(Path.Combine(m_sTemp, "Update.txt"), "old");
            // The script writes started.txt into its own folder, giving the last test a file to
            // wait for once the program is started again. chmod makes it runnable.
            File.WriteAllText(Path.Combine(m_sTemp, "app.sh"), "#!/bin/sh\necho started > \"$(dirname \"$0\")/started.txt\"\n");
            Process.Start("chmod", "+x " + Path.Combine(m_sTemp, "app.sh")).WaitForExit();
            Call(m_oForm, "ReadLocalSettings");
            SetField("m_sMUAppName", "MobileIDTest");
            SetField("m_sPath", m_sTemp + Path.DirectorySeparatorChar);
            SetField("m_sExecutable", Path.Combine(m_sTemp, "app.sh"));
            try
            {
                // bExitApp goes in through the argument array and is read back from it after
                // Invoke.
                object[] oArgs = { bExitApp };
                int I = (int)Call(m_oForm, "CheckForMobileUpdates", oArgs);
                bExitApp = (bool)oArgs[0];
                return I;
            }
            finally { Directory.Delete(sServerApp, true); }
        }

        [Fact]
        public void AChangedFileIsStagedAndNoGoesOnToTheLogon()
        {
            bool bExitApp = false;
            // Answering No stages the changed file under MUStaging and carries on without exiting.
            var oQuestion = FormDriver.AnswerMessage("Updates Available", DialogResult.No);
            Assert.Equal(0, CheckForUpdates(ref bExitApp));
            Assert.False(bExitApp);
            Assert.StartsWith("There are updates available at the server.", oQuestion());
            Assert.Equal("new", File.ReadAllText(Path.Combine(m_sTemp, "MUStaging", "Update.txt")));
        }

        [Fact]
        public void UpdatesCancelledAtTheInstallQuestionGoOn()
        {
            bool bExitApp = false;
            // Yes, then Cancel at the install question: CheckForUpdates still returns 0, keeps the
            // app running and reports the cancel.
            FormDriver.AnswerMessage("Updates Available", DialogResult.Yes);
            FormDriver.AnswerMessage("Install Updates", DialogResult.Cancel);
            var oMessage = FormDriver.AnswerMessage("MobileID", DialogResult.OK);
            Assert.Equal(0, CheckForUpdates(ref bExitApp));
            Assert.False(bExitApp);
            Assert.Equal("Updates cancelled.", oMessage());
        }

        [Fact]
        public void YesAndOkStartTheInstallerWhichPutsTheFileInPlaceAndStartsTheProgramAgain()
        {
            bool bExitApp = false;
            FormDriver.AnswerMessage("Updates Available", DialogResult.Yes);
            FormDriver.AnswerMessage("Install Updates", DialogResult.OK);
            Assert.Equal(0, CheckForUpdates(ref bExitApp));
            // With Yes and OK, the app is told to exit and m_bUpdater is set.
            Assert.True(bExitApp);
            Assert.True((bool)Field("m_bUpdater"));

            // The installer started waits for this process to end: stop it, and run it again for a
            // process that has ended.
            string sInstaller = Path.Combine(m_sTemp, "MUStaging", "MUGPDAUpdate.exe");
            // Scans each process's command line under /proc, so this part runs only on Linux.
            // Exceptions are ignored because a process can end between being listed and being
            // read.
            foreach (string sProc in Directory.GetDirectories("/proc").Where(d => File.Exists(Path.Combine(d, "cmdline"))))
            {
                try
                {
                    if (File.ReadAllText(Path.Combine(sProc, "cmdline")).Contains(sInstaller))
                        Process.GetProcessById(int.Parse(Path.GetFileName(sProc))).Kill();
                }
                catch (Exception) { }
            }
            // Its PID names a process that has already ended, so the rerun installer has nothing
            // to wait for.
            Process oEnded = Process.Start("true");
            oEnded.WaitForExit();
            string sSettings = Path.ChangeExtension(sInstaller, "txt");
            // The installer's settings file sits beside it with a .txt extension. Its Process line
            // is switched from this test's PID to the ended one.
            File.WriteAllText(sSettings, File.ReadAllText(sSettings).Replace("Process = " + Process.GetCurrentProcess().Id, "Process = " + oEnded.Id));
            Process oInstaller = Process.Start("mono", sInstaller);
            oInstaller.WaitForExit();
            // The program is started without the installer waiting for it, so this polls up to 50
            // times at 100 ms, about 5 seconds, for started.txt.
            for (int i = 0; i < 50 && !File.Exists(Path.Combine(m_sTemp, "started.txt")); i++)
                System.Threading.Thread.Sleep(100);

            // A 0 exit code, the new file in the program folder and the script having run together
            // show that the install completed.
            Assert.Equal(0, oInstaller.ExitCode);
            Assert.Equal("new", File.ReadAllText(Path.Combine(m_sTemp, "Update.txt")));
            Assert.True(File.Exists(Path.Combine(m_sTemp, "started.txt")));
        }
    }
}
