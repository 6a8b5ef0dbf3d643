/*
 * Holds fixed GUID strings for the assembly and, for each of two controls, a class ID and an
 * interface ID.
 */
namespace OTControl2010 {
    static class modGUIDs {
        /// <summary>
        /// Each value is written as bare hex groups, without braces.
        /// </summary>
        internal const string ASSEMBLY_GUID = "EC2EC3D8-8D55-4A32-B0B0-701C3C1A9960";
        internal const string CCTRLLanbeTroClassID = "BC4FD5DB-0F15-427B-8E8C-0B97F4FAAE1C";
        internal const string CCTRLLanbeTroInterfaceID = "BC4FD5DB-0F15-427B-8E8C-0B97F4FAAE1C";
        internal const string CCTRLWalkForwardClassID = "07593E61-6664-4ED7-9540-90DF7A87BF0A";
        internal const string CCTRLWalkForwardInterfaceID = "6C87CF35-48EF-43B9-A51D-3E642C1A3171";
    }
}
