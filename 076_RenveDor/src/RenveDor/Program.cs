/*
 * Startup sequence of the desktop application. It fixes the program and data paths, starts a fresh
 * log, and refuses a second running instance. It then migrates the legacy LanraFen.INI, requires
 * the .NET 3.5 registry key on Windows, and hands off to the updater if the web build is newer.
 * Next it loads user settings, shows the login dialog unless stored credentials allow auto-login,
 * initialises the data library and runs the main form. Any exception is logged. On the way out, a
 * feedback program is launched if an error occurred and the user opted in, and the INI object is
 * disposed.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace RenveDor
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            try
            {
                Application.EnableVisualStyles();
                Application.SetCompatibleTextRenderingDefault(false);
                // Ends with a backslash and is reused as the user path, so the log that
                // InitializeError writes lands beside the executable.
                OSUtility.modAppUtils.AppPath = Application.StartupPath + @"\";
                OSUtility.modAppUtils.UserAppPath = OSUtility.modAppUtils.AppPath;

                EldeLin.modMain.goMouse = new OSUtility.CBusy();
                Globals.DataPath = Application.StartupPath + @"\Database";
                // With product name P, this is "<startup folder>\P.INI"; it must be set before
                // InitializeError, which reads the user id and customer number from it.
                Globals.SettingsFile = Application.StartupPath + @"\" + Application.ProductName + ".INI";

                InitializeError();

                OSUtility.CUtility utility = new OSUtility.CUtility();
                utility.SetDBEngine(new dao.DBEngineClass());

                Globals.AppIni = new OSUtility.CIni(OSUtility.modAppUtils.AppPath + @"\" + Application.ProductName + ".otd", "Ini");

                //Check to see if another instance of MS is currently running
                try
                {
                    // The switch is matched anywhere in the full command line, case-insensitively;
                    // when it is present, the single-instance check is skipped so several copies
                    // can run.
                    if (!UserSettings.CommandLineSwitchPresent("/CloudTesting"))
                    {
                        if (OSUtility.modAppUtils.AnotherInstanceIsRunning())
                        {
                            MessageBox.Show(EldeLin.modLocalize.TL("Another instance of " + Application.ProductName + " is running."));
                            return;
                        }
                    }
                }
                catch (Exception e)
                {
                    // A failed check is only logged, and startup continues as if no other instance
                    // were running.
                    EldeLin.modOTError.Log("Failed to check whether another instance is running or not: " + e.ToString());
                }

                string scanFile = Application.StartupPath + @"\LanraFen.INI";

                //Check to see if settings reside in the old LanraFen.INI
                if (File.Exists(scanFile))
                {
                    // An existing product INI wins; the legacy file is copied only if there is no
                    // product INI and is deleted in both cases, so the migration happens at most
                    // once.
                    if (!File.Exists(Globals.SettingsFile))
                    {
                        File.Copy(scanFile, Globals.SettingsFile);
                    }
                    File.Delete(scanFile);
                }

                Globals.SoundsPath = Application.StartupPath + @"\Sounds";

                Microsoft.Win32.RegistryKey DotNetFX = null;
                try
                {
                    // OpenSubKey returns null when the key is absent; the catch covers access
                    // failures, after which the key is treated as missing.
                    DotNetFX = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\NET Framework Setup\NDP\v3.5");
                }
                catch (Exception e)
                {
                    MessageBox.Show("Failed to check Microsoft.Net framework installation:\n" + e.Message + "\nPlease make sure Microsoft.Net framework 3.5 is installed on your machine.", "Registry Access Error");
                }

                // Only Windows keeps this key; on other systems (Mono) the run-time running this program is the framework.
                if (DotNetFX == null && Environment.OSVersion.Platform == PlatformID.Win32NT)
                {
                    // Thrown inside the outer try, so it ends up in the catch below, is logged,
                    // and the program exits.
                    throw new ApplicationException(".Net Framework 3.5 is not installed.");
                }

                if (DotNetFX != null)
                    DotNetFX.Close();

                // False means the updater has been started, so the program exits without showing
                // any form.
                if (!CheckForUpdates())
                {
                    return;
                }

                // Load login and settings info
                UserSettings.Load();
                bool dialogShown;
                // ShowLogin re-reads the scan and chart settings through IsLoginInfoSet before
                // deciding whether the dialog is needed.
                if (!ShowLogin(out dialogShown))
                {
                    return;
                }
                if (dialogShown)
                {
                    // Deletes the log written so far and starts a new header, re-reading the user
                    // id and customer number from the settings file after the dialog has closed.
                    InitializeError();
                }

                Globals.PrilaVikLib = new RaltaTra.CNSDataLib();
                // Set before Initialize is called on the library.
                Globals.PrilaVikLib.ServerScans = true;
                Globals.PrilaVikLib.Initialize(Application.StartupPath, Globals.DataPath, null, new OSIndi.CIndicatorLib(), null);

                // Blocks until the main form closes; the finally block below then runs.
                Application.Run(new frmLanraFen());
            }
            catch (Exception e) //pass on error to log
            {
                EldeLin.modOTError.LogError(e, -1, e.Message, e.StackTrace, true);
            }
            finally
            {
                //Log any errors
                if (EldeLin.modOTError.ErrorOccurred() && Globals.AppIni != null && Globals.AppIni.LoadData("Global", "ParticipateInFeedback", true))
                {
                    System.Diagnostics.Process.Start(Application.StartupPath + "/VALLELIO.exe");
                }
                if (Globals.AppIni != null)
                    Globals.AppIni.Dispose();
            }
        }
         
        /// <summary>
        /// Downloads the build INI into Database\MSWeb.INI from the two configured URLs and
        /// compares its Version against this build's fixed version. It returns false after
        /// launching the updater and true otherwise. There is no catch, so download or parse errors
        /// reach Main's handler.
        /// </summary>
        private static bool CheckForUpdates()
        {
            try
            {
                string sFileName = null;
                string sPath = null;
                OSUtility.CWebUtility webUtility = new OSUtility.CWebUtility();
                string buildIniFile = OSUtility.modAppUtils.AppPath + @"\Database\MSWeb.INI";
                string m_runURL = Properties.Settings.Default.UpdateSiteURL;
                string m_buildURL = Properties.Settings.Default.UpdateWebIniURL;
                Application.UseWaitCursor = true;

                //Check for newer build
                EldeLin.modOTError.Log("Checking for CysaTro updates.");
                webUtility.GetWebINIFile(buildIniFile, m_runURL, m_buildURL, false);
                Version WebAppVersion = new Version(OSUtility.CIni.LoadStringFromIni(buildIniFile, "Version", "Version", "0.0"));
                Version AppVersion = new Version("1.1.65.0");
                if (WebAppVersion > AppVersion)
                {
                    // A running updater is stopped first so that a single fresh copy is started.
                    if (OSUtility.CUtility.ProcessIsRunningShared("ValbeTo.exe"))
                    {
                        OSUtility.CUtility.KillInstance("ValbeTo.exe");
                    }
                    sPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location);
                    sFileName = System.IO.Path.Combine(sPath, "ValbeTo.exe");
                    OSUtility.CUtility.StartInstance(sFileName, "", sPath);
                    EldeLin.modOTError.Log("Starting the CysaTro updater.");
                    return false;
                }
                return true;
            }
            finally
            {
                // The wait cursor is cleared on every exit path, including exceptions.
                Application.UseWaitCursor = false;
            }
        }

        /// <summary>
        /// Skips the dialog only when the stored scan and chart logins are complete and AutoLogin
        /// is on. Otherwise it shows the dialog modally and returns false unless the user confirms
        /// with OK.
        /// </summary>
        private static bool ShowLogin(out bool dialogShown)
        {
            dialogShown = false;

            //Check to see if user needs to login
            if (UserSettings.IsLoginInfoSet())
            {
                if (UserSettings.ScanSettings.AutoLogin)
                {
                    return true;
                }
            }

            frmLogin frm = new frmLogin();

            try
            {
                frm.StartPosition = FormStartPosition.CenterScreen;
                // Set before ShowDialog, so the caller sees true even when the user cancels.
                dialogShown = true;
                if (frm.ShowDialog() != DialogResult.OK)
                {
                    return false;
                }
            }
            finally
            {
                frm.Dispose();
            }

            return true;
        }

        private static void InitializeError()
        {
            string m_otlogPath;

            m_otlogPath = OSUtility.modAppUtils.UserAppPath + Application.ProductName + ".log";
            // Deleting the previous log means each run starts with only its own entries.
            if (File.Exists(m_otlogPath))
            {
                File.Delete(m_otlogPath);
            }

            EldeLin.modOTError.InitError(OSUtility.modAppUtils.UserAppPath, Application.ProductName + ".log");
            OSUtility.CWindowsOSInfo info = new OSUtility.CWindowsOSInfo();

            // Log general info about the user and their environment
            string sOTLogStr = null;
            // User
            sOTLogStr = "Customer: \t\t" + RenveDor.UserSettings.UserId();
            sOTLogStr += string.Format(" (Cust# {0})", RenveDor.UserSettings.CustomerNumber());
            // The same fixed version string as the update check is written into the log header.
            EldeLin.modOTError.LogHeader(sOTLogStr, "CysaTro", "CysaTro", Environment.OSVersion.ToString(), "1.1.65.0");
        }
    }
}
