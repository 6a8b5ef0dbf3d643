/*
 * Holds the project's full and short names, its namespace and the log file name as internal
 * constants.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace OSTrendBreak {
    
    
    [Microsoft.VisualBasic.CompilerServices.StandardModule()]
    internal sealed class modMain {
        
        internal const string PROJECT_NAME = "Trend Break Rule Library";
        
        internal const string PROJECT_NAME_SHORT = "TrendBreak";
        
        internal const string PROJECT_NAMESPACE = "OSTrendBreak";
        
        internal const string LOG_FILE = "OT.log";
    }
}
