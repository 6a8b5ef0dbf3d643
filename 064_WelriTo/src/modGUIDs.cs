using Microsoft.VisualBasic.CompilerServices;

namespace WelriTo
{
    /// <summary>
    /// GUID details for the assembly, its classes and their interfaces.
    /// Don't regenerate any Interface ID's, and preferably don't remove or change
    /// the old ClassID's because it can break existing systems.
    /// </summary>
    [StandardModule]
    internal sealed class modGUIDs
    {
        /// <remarks>A3B9CB0F-24C5-4A1A-A283-121034C2DA2C</remarks>
        internal const string ASSEMBLY_GUID = "A3B9CB0F-24C5-4A1A-A283-121034C2DA2C";

        /// <remarks>D629F729-DE28-4682-98B9-04973B5D8E30</remarks>
        internal const string CCTRLLanbeTroClassID = "D629F729-DE28-4682-98B9-04973B5D8E30";

        /// <remarks>D629F729-DE28-4682-98B9-04973B5D8E30</remarks>
        internal const string CCTRLLanbeTroInterfaceID = "D629F729-DE28-4682-98B9-04973B5D8E30";

        /// <remarks>1CD07124-C337-4BB3-A898-55C808C011DF</remarks>
        internal const string CCTRLWalkForwardClassID = "1CD07124-C337-4BB3-A898-55C808C011DF";

        /// <remarks>A69D0E66-A433-49B1-9D67-6D5B26F564E3</remarks>
        internal const string CCTRLWalkForwardInterfaceID = "A69D0E66-A433-49B1-9D67-6D5B26F564E3";
    }
}
