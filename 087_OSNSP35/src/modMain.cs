/*
 * Holds project-wide constants: the library's long and short names, its namespace and the log file
 * name.
 */
namespace OSNSP35
{
    [Microsoft.VisualBasic.CompilerServices.StandardModule()]
    internal sealed class modMain
    {
        internal const string PROJECT_NAME = "NSP-35 Library";
        internal const string PROJECT_NAME_SHORT = "NSP35";
        internal const string PROJECT_NAMESPACE = "OSNSP35";
        internal const string LOGFILE = "OT.log";
    }
}
