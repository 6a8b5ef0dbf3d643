/*
 * Holds one constant, the assembly's GUID string, for use within the project.
 */
namespace OSNSP35
{
    [Microsoft.VisualBasic.CompilerServices.StandardModule()]
    internal sealed class modGUIDs
    {
        internal const string ASSEMBLY_GUID = "C2ADC3DD-7DFD-4DCC-947D-1A36E5588765";
    }
}
