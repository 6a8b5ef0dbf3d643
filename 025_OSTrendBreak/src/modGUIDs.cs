/*
 * Holds the assembly's GUID string as a constant in a VB-style module.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace OSTrendBreak {
    
    
    [Microsoft.VisualBasic.CompilerServices.StandardModule()]
    internal sealed class modGUIDs {
        
        internal const string ASSEMBLY_GUID = "7B30760E-A32E-48D9-8E1D-DC6FFCD7CA23";
    }
}
