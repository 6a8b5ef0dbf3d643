/*
 * Holds the project's long name, short name and namespace as constants.
 */
namespace OSFVE
{
    class modMain
    {
        internal const string PROJECT_NAME = "Finite Volume Element Library";
        internal const string PROJECT_NAME_SHORT = "FVE";
        internal const string PROJECT_NAMESPACE = "OSFVE";
    } 
}
