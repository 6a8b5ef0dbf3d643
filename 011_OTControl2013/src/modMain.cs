/*
 * Holds compile-time string constants for the project's full and short display names, its
 * namespace and an absolute path to a key file.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace OTControl2013
{
    internal static class modMain
    {
        internal const string PROJECT_NAME = "Control Library";
        internal const string PROJECT_NAME_SHORT = "Control";
        internal const string PROJECT_NAMESPACE = "OTControl2013";

        internal const string PROJECT_ASSEMBLY_KEY = "W:\\VB60\\Dlls\\Control.snk";
    }
}
