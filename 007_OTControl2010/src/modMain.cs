/*
 * Holds the project's name strings and its namespace.
 */
namespace OTControl2010 {
    static class modMain {
        internal const string PROJECT_NAME = "Control Library";
        internal const string PROJECT_NAME_SHORT = "Control";
        internal const string PROJECT_NAMESPACE = "OTControl2010";
        /// <summary>
        /// A verbatim string, so the backslashes in this key file path stay literal.
        /// </summary>
        internal const string PROJECT_ASSEMBLY_KEY = @"X:\VB60\Dlls\Control.snk";
    }
}
