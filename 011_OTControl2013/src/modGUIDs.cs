/*
 * Groups fixed GUID-format strings as compile-time constants: one for the assembly, and a class ID
 * and interface ID for each of two controls.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace OTControl2013
{
    internal static class modGUIDs
    {
        // Internal constants
        internal const string ASSEMBLY_GUID = "AFA3C5E9-337B-4320-B146-1473256EB7D1";

        // Classes
        internal const string CCTRLLanbeTroClassID = "B117CB95-6F27-4A28-A927-0557D8C01256";
        /// <summary>
        /// This holds the same value as the class ID above, unlike the WalkForward pair below,
        /// whose two IDs differ.
        /// </summary>
        internal const string CCTRLLanbeTroInterfaceID = "B117CB95-6F27-4A28-A927-0557D8C01256";
        
        internal const string CCTRLWalkForwardClassID = "A6064CBE-B0CC-4089-9502-DDC4328896CE";
        internal const string CCTRLWalkForwardInterfaceID = "A88CE200-03B7-4881-BFDE-AFF2B385C0F7";
    }
}
