/*
 * Plain holders for scan login, chart-feed login, alert and display options, plus the static
 * UserSettings class that keeps one current instance of each and loads or saves them as keys in
 * the Globals.SettingsFile INI. Each Load method builds a new object and assigns it through an out
 * parameter, and Load passes the static fields, so objects captured earlier keep their old values.
 * Chart credentials are stored per provider, except for OmniData and CysaTro, which read the
 * LoginInfo credentials used for scanning. The HasEmptyFields checks decide through IsLoginInfoSet
 * whether Program shows the login dialog.
 */
using System;

namespace RenveDor
{
    /// <summary>
    /// Orders by user id, then password, using case-sensitive culture comparison, and returns 0
    /// only when both match. Passing any other type throws on the cast.
    /// </summary>
    class ScanLoginSettings : IComparable
    {
        public string UserId;
        public string Password;

        public bool HasEmptyFields()
        {
            // Only string.Empty counts as empty; a null field passes this test.
            return UserId == string.Empty ||
                     Password == string.Empty;
        }

        public int CompareTo(object obj)
        {
            ScanLoginSettings settings = (ScanLoginSettings)obj;

            int result = string.Compare(UserId, settings.UserId);
            if (result != 0)
            {
                return result;
            }

            result = string.Compare(Password, settings.Password);
            if (result != 0)
            {
                return result;
            }

            return 0;
        }
    }

    class ScanSettings
    {
        public ScanLoginSettings LoginSettings;
        /// <summary>
        /// Also decides whether SaveScanSettings writes the password to disk or blanks it.
        /// </summary>
        public bool AutoLogin;

        public ScanSettings()
        {
            LoginSettings = new ScanLoginSettings();
        }

        public bool HasEmptyFields()
        {
            return LoginSettings.HasEmptyFields();
        }
    }

    class ChartLoginSettings : IComparable
    {
        public string DataProvider;
        public string DataUserId;
        public string DataPassword;

        public bool HasEmptyFields()
        {
            // Provider "None" in any case needs no credentials and is never empty; for any other
            // provider, a blank provider, user id or password makes this true. A null provider
            // throws on ToUpper.
            return DataProvider.ToUpper() != "NONE" &&
                     (DataProvider == string.Empty ||
                      DataUserId == string.Empty ||
                      DataPassword == string.Empty);
        }

        public int CompareTo(object obj)
        {
            ChartLoginSettings settings = (ChartLoginSettings)obj;

            // The provider is compared ignoring case, the credentials with case.
            int result = string.Compare(DataProvider, settings.DataProvider, true);
            if (result != 0)
            {
                return result;
            }

            result = string.Compare(DataUserId, settings.DataUserId);
            if (result != 0)
            {
                return result;
            }

            result = string.Compare(DataPassword, settings.DataPassword);
            if (result != 0)
            {
                return result;
            }

            return 0;
        }
    }

    class ChartSettings
    {
        public ChartLoginSettings LoginSettings;
        public int AutoUpdateChartsInterval;

        public ChartSettings()
        {
            LoginSettings = new ChartLoginSettings();
        }

        public bool HasEmptyFields()
        {
            return LoginSettings.HasEmptyFields();
        }
    }

    class AlertSettings
    {
        public bool AlertsEnabled;
        public bool AlertsSpeakSymbols;
        public bool AlertsSpeakScan;
        public string AlertsSpeakVoice;
        public string AlertFile;
        public bool OnlyAlertWhenAppIsNotActive;
        public int MaxAlertInterval;
    }

    class DisplaySettings
    {
        public bool UseGradientColorForGridRows;
    }

    static class UserSettings
    {
        /// <summary>
        /// Replaced wholesale by the Load methods, so read these fields each time rather than
        /// keeping references to the objects.
        /// </summary>
        public static ScanSettings ScanSettings = new ScanSettings();
        public static ChartSettings ChartSettings = new ChartSettings();
        public static AlertSettings AlertSettings = new AlertSettings();
        public static DisplaySettings DisplaySettings = new DisplaySettings();

        public static bool IsLoginInfoSet()
        {
            // Re-reads scan and chart settings from disk first, so unsaved in-memory edits are
            // discarded before the check.
            LoadScanSettings(out ScanSettings);
            LoadChartSettings(string.Empty);

            return !ScanSettings.HasEmptyFields() && !ChartSettings.HasEmptyFields();
        }

        public static bool IsOmnidataFeedSelected()
        {
            return string.Compare(ChartSettings.LoginSettings.DataProvider, "OmniData", true) == 0;
        }

        public static bool NoDataFeedSelected()
        {
            return string.Compare(ChartSettings.LoginSettings.DataProvider, "None", true) == 0;
        }

        public static bool ChardsFeedNeverSelected()
        {
            // Returns the stored ChartsFeedSelected flag, which is false until SaveChartSettings
            // writes it as true.
            return OSUtility.CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "Charts", "ChartsFeedSelected", false);
        }

        public static bool IsCysaTroFeedSelected()
        {
            return string.Compare(ChartSettings.LoginSettings.DataProvider, "CysaTro", true) == 0;
        }

        public static void Load()
        {
            LoadScanSettings(out ScanSettings);
            LoadChartSettings(string.Empty);
            LoadAlertSettings(out AlertSettings);
            LoadDisplaySettings(out DisplaySettings);
        }

        public static void Save()
        {
            SaveScanSettings();
            SaveChartSettings();
            SaveAlertSettings();
            SaveDisplaySettings();
        }

        /// <summary>
        /// Missing keys fall back to the empty-string and false defaults given here.
        /// </summary>
        public static void LoadScanSettings(out ScanSettings scanSettings)
        {
            scanSettings = new ScanSettings();
            scanSettings.LoginSettings.UserId = OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "LoginInfo", "UserId", "");
            scanSettings.LoginSettings.Password = OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "LoginInfo", "Password", "");
            scanSettings.AutoLogin = OSUtility.CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "LoginInfo", "AutoLogin", false);
        }

        public static string UserId()
        {
            return OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "LoginInfo", "UserId", "");
        }

        public static void SaveCustomerNumber(int customerNumber)
        {
            // Stored through NumericToUS and read back by CustomerNumber with StringToIntegerUS,
            // with "0" used when the key is absent.
            OSUtility.CIni.SaveStringToIni(Globals.SettingsFile, "Registration", "CustomerNumber",
                                           OSUtility.modDBUtils.NumericToUS(customerNumber));
        }

        public static int CustomerNumber()
        {
            return OSUtility.modDBUtils.StringToIntegerUS(OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "Registration", "CustomerNumber", "0"));
        }

        /// <summary>
        /// An empty provider means the provider is read from the INI instead of being forced by the
        /// caller.
        /// </summary>
        public static void LoadChartSettings(string dataProvider)
        {
            LoadChartSettings(dataProvider, out ChartSettings);
        }

        public static void LoadChartSettings(string dataProvider, out ChartSettings chartSettings)
        {
            chartSettings = new ChartSettings();

            if (dataProvider == string.Empty)
            {
                // CysaTro is the provider when the INI has no DataProvider key.
                chartSettings.LoginSettings.DataProvider = OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "Charts", "DataProvider", "CysaTro");
            }
            else
            {
                chartSettings.LoginSettings.DataProvider = dataProvider;
            }

            // For provider X, credentials come from Charts keys X_DataUserId and X_DataPassword;
            // for OmniData or CysaTro, in any case, they come from the LoginInfo UserId and
            // Password keys, the same ones the scan login uses.
            if (string.Compare(chartSettings.LoginSettings.DataProvider, "OmniData", true) != 0 &&
                string.Compare(chartSettings.LoginSettings.DataProvider, "CysaTro", true) != 0)
            {
                chartSettings.LoginSettings.DataUserId = OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "Charts", chartSettings.LoginSettings.DataProvider + "_DataUserId", "");
                chartSettings.LoginSettings.DataPassword = OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "Charts", chartSettings.LoginSettings.DataProvider + "_DataPassword", "");
            }
            else
            {
                chartSettings.LoginSettings.DataUserId = OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "LoginInfo", "UserId", "");
                chartSettings.LoginSettings.DataPassword = OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "LoginInfo", "Password", "");
            }

            // int.Parse throws FormatException if the stored value is not a whole number; 5 is
            // used when the key is missing.
            chartSettings.AutoUpdateChartsInterval = int.Parse(OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "Charts", "AutoUpdateInterval", "5"));
        }

        public static void SaveScanSettings()
        {
            OSUtility.CIni.SaveStringToIni(Globals.SettingsFile, "LoginInfo", "UserId", ScanSettings.LoginSettings.UserId);

            // Save password if auto login is true
            if (ScanSettings.AutoLogin)
            {
                OSUtility.CIni.SaveStringToIni(Globals.SettingsFile, "LoginInfo", "Password", ScanSettings.LoginSettings.Password);
            }
            else
            {
                OSUtility.CIni.SaveStringToIni(Globals.SettingsFile, "LoginInfo", "Password", "");
            }

            OSUtility.CIni.SaveStringBooleanToIni(Globals.SettingsFile, "LoginInfo", "AutoLogin", ScanSettings.AutoLogin);
        }

        public static void SaveChartSettings()
        {
            OSUtility.CIni.SaveStringToIni(Globals.SettingsFile, "Charts", "DataProvider", ChartSettings.LoginSettings.DataProvider);
            // Credentials are always written under provider-prefixed keys; for OmniData and
            // CysaTro, LoadChartSettings reads LoginInfo instead, so it does not read these keys
            // back.
            OSUtility.CIni.SaveStringToIni(Globals.SettingsFile, "Charts", ChartSettings.LoginSettings.DataProvider + "_DataUserId", ChartSettings.LoginSettings.DataUserId);
            OSUtility.CIni.SaveStringToIni(Globals.SettingsFile, "Charts", ChartSettings.LoginSettings.DataProvider + "_DataPassword", ChartSettings.LoginSettings.DataPassword);
            OSUtility.CIni.SaveStringToIni(Globals.SettingsFile, "Charts", "AutoUpdateInterval", ChartSettings.AutoUpdateChartsInterval.ToString());
            // Recorded on every save, and read back by ChardsFeedNeverSelected.
            OSUtility.CIni.SaveStringBooleanToIni(Globals.SettingsFile, "Charts", "ChartsFeedSelected", true);
        }

        public static void LoadAlertSettings(out AlertSettings alertSettings)
        {
            alertSettings = new AlertSettings();
            // The second argument of each call is the value used when the key is absent.
            alertSettings.AlertsEnabled = OSUtility.CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "Alerts", "Enabled", false);
            alertSettings.AlertsSpeakSymbols = OSUtility.CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "Alerts", "SpeakSymbols", true);
            alertSettings.AlertsSpeakVoice = OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "Alerts", "AlertsSpeakVoice", "Microsoft Zira Desktop");
            alertSettings.AlertsSpeakScan = OSUtility.CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "Alerts", "AlertsSpeakScan", true);
            alertSettings.AlertFile = OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "Alerts", "File", "DingLing.wav");
            alertSettings.OnlyAlertWhenAppIsNotActive = OSUtility.CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "Alerts", "OnlyAlertWhenAppIsNotActive", true);
            // Like the chart interval, a non-numeric stored value makes int.Parse throw.
            alertSettings.MaxAlertInterval = int.Parse(OSUtility.CIni.LoadStringFromIni(Globals.SettingsFile, "Alerts", "MaxAlertInterval", "5"));
        }

        public static void SaveAlertSettings()
        {
            OSUtility.CIni.SaveStringBooleanToIni(Globals.SettingsFile, "Alerts", "Enabled", AlertSettings.AlertsEnabled);
            OSUtility.CIni.SaveStringBooleanToIni(Globals.SettingsFile, "Alerts", "SpeakSymbols", AlertSettings.AlertsSpeakSymbols);
            OSUtility.CIni.SaveStringToIni(Globals.SettingsFile, "Alerts", "AlertsSpeakVoice", AlertSettings.AlertsSpeakVoice);
            OSUtility.CIni.SaveStringBooleanToIni(Globals.SettingsFile, "Alerts", "AlertsSpeakScan", AlertSettings.AlertsSpeakScan);
            OSUtility.CIni.SaveStringToIni(Globals.SettingsFile, "Alerts", "File", AlertSettings.AlertFile);
            OSUtility.CIni.SaveStringBooleanToIni(Globals.SettingsFile, "Alerts", "OnlyAlertWhenAppIsNotActive", AlertSettings.OnlyAlertWhenAppIsNotActive);
            OSUtility.CIni.SaveStringToIni(Globals.SettingsFile, "Alerts", "MaxAlertInterval", AlertSettings.MaxAlertInterval.ToString());
        }

        public static void LoadDisplaySettings(out DisplaySettings displaySettings)
        {
            displaySettings = new DisplaySettings();
            displaySettings.UseGradientColorForGridRows = OSUtility.CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "Display", "UseGradientColor", true);
        }

        public static void SaveDisplaySettings()
        {
            OSUtility.CIni.SaveStringBooleanToIni(Globals.SettingsFile, "Display", "UseGradientColor", DisplaySettings.UseGradientColorForGridRows);
        }

        public static bool CommandLineSwitchPresent(string cmdSwitch)
        {
            // A substring match over the whole command line, including the program path, ignoring
            // case: "/cloudtesting" matches, and so does "/CloudTestingX".
            return (Environment.CommandLine.IndexOf(cmdSwitch, StringComparison.InvariantCultureIgnoreCase) != -1);
        }
    }
}
