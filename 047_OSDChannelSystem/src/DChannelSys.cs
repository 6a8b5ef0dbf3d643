/*
 * Declares a library for the EldeLin host framework by subclassing CLibraryBase with a fixed
 * numeric ID and display name, and passes its error-log setup straight to the shared EldeLin
 * logger. Static classes hold constants for trace and log file names, an assembly GUID and project
 * names, plus one shared mouse field.
 */
using EldeLin;

namespace OSDChannelSystem
{
    public class CSystemsLib : CLibraryBase
    {
        /// <summary>
        /// Delegates to the shared EldeLin logger so this library writes errors where the host
        /// expects.
        /// </summary>
        public override void InitError(string sPath, string sLogFile)
        {
            EldeLin.modOTError.InitError(sPath, sLogFile);
        }

        public override int LibraryID => 214;

        public override string Name => "Donchian Channel System";
    }

    /// <summary>
    /// The file-name constants are bare names with no directory part.
    /// </summary>
    static class modGeneral
    {
        internal static EldeLin.INSMouse goMouse;
        public const string VBTRACETXTFILE = "DChannel.txt";
        public const string LOGFILE = "ot.log";
    }

    static class modGUIDs
    {
        internal const string ASSEMBLY_GUID = "25BF7B5D-F606-4451-ADEA-C07AD74709D2";
    }

    static class modMain
    {
        internal const string PROJECT_NAME = "Donchian Channel Systems Library";
        internal const string PROJECT_NAME_SHORT = "DChannel";
        internal const string PROJECT_NAMESPACE = "OSDChannel";
    }
}
