/*
 * Holds the assembly GUID as one internal string constant.
 */
namespace OSFVE
{
    class modGUIDs
    {
        internal const string ASSEMBLY_GUID = "D22C2DDD-3187-449F-9E8C-F200ADAA8A14";
    } 
}
