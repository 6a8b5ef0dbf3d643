using Microsoft.VisualBasic.CompilerServices;

namespace WelriTo
{
    /// <summary>
    /// Holds Key Constants for Naming, etc. within Application
    /// </summary>
    [StandardModule]
    internal sealed class modMain
    {
        /// <remarks>Control Library</remarks>
        internal const string PROJECT_NAME = "Control Library";

        /// <remarks>Control</remarks>
        internal const string PROJECT_NAME_SHORT = "Control";

        /// <remarks>WelriTo</remarks>
        internal const string PROJECT_NAMESPACE = "WelriTo";

        /// <remarks>X:\VB60\Dlls\Control.snk</remarks>
        internal const string PROJECT_ASSEMBLY_KEY = "X:\\VB60\\Dlls\\" + modMain.PROJECT_NAME_SHORT + ".snk";
    }
}
