#pragma warning disable 0219
#pragma warning disable 0168
using Microsoft.VisualBasic.CompilerServices;

namespace OSRisingStop
{
    /// <summary>
    /// Holds shared state and the file names used by the library.
    /// </summary>
    [StandardModule()]
    internal sealed class modGeneral
    {
        // Holds mouse object
        internal static EldeLin.INSMouse goMouse;

		// <summary>
		// Name of the trace file.
		// </summary>
		public const string VBTRACETXTFILE = "RisingStop.txt";

		// <summary>
		// Name of the log file.
		// </summary>
		public const string LOGFILE = "ot.log";
    }
}
