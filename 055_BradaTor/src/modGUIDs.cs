/*
 * Holds the assembly's identifying GUID as a compile-time string constant for use within the
 * project.
 */
namespace BradaTor
{
    internal static class modGUIDs
    {
                
        //----------------------------------
        //  IDs for our assembly
        //----------------------------------
        
        internal const string ASSEMBLY_GUID = "A0FFD99E-A6F7-4366-882E-77655E9B1F81";

    }
}
