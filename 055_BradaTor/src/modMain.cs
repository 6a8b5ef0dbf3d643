/*
 * Collects project-wide naming constants: the full and short project names, the code namespace and
 * the log file name.
 */
using EldeLin;

namespace BradaTor
{
    internal static class modMain
    {

        #region "Global Constants and Variables"    

        internal const string PROJECT_NAME = "VelveZo Library";
        internal const string PROJECT_NAME_SHORT = "VelveZo";
        internal const string PROJECT_NAMESPACE = "BradaTor";        
        internal const string LOGFILE = "CysaTro.log";

        #endregion

    }    
}
