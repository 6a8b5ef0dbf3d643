/*
 * Holds the library's project names and log file name as constants; no code runs here.
 */
using Microsoft.VisualBasic;
using EldeLin;
using System.Windows.Forms;
using System.Security.Permissions;

namespace OSPositionTrader
{
    internal sealed class modMain
    {
        internal const string PROJECT_NAME = "Position Trader Library";
        internal const string PROJECT_NAME_SHORT = "Position Trader";
        internal const string PROJECT_NAMESPACE = "OSPosition Trader";
        internal const string LOGFILE = "OT.log";
    }
}
