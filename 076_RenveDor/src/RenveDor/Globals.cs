namespace RenveDor
{
    /// <summary>
    /// Paths and shared objects of the program, set once in Program.Main before the main window opens.
    /// </summary>
    static class Globals
    {
        /// <summary>The application's .otd settings store (form positions, tree node states, feedback flag).</summary>
        public static OSUtility.CIni AppIni;
        /// <summary>Folder of the program's databases (StartupPath\Database).</summary>
        public static string DataPath;
        /// <summary>The user settings INI file (StartupPath\ProductName.INI).</summary>
        public static string SettingsFile;
        /// <summary>Folder of the alert sound files (StartupPath\Sounds).</summary>
        public static string SoundsPath;
        /// <summary>The scan data library, initialized for server scans.</summary>
        public static RaltaTra.CNSDataLib PrilaVikLib;
    }
}
