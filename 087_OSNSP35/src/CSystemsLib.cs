/*
 * Reports this library's fixed identity to the host and hands error-log setup to modOTError.
 */
using EldeLin;

namespace OSNSP35
{
    public class CSystemsLib : CLibraryBase
    {

        public override void InitError(string sPath, string sLogFile)
        {
            modOTError.InitError(sPath, sLogFile);
        }

        public override bool Proprietary
        {
            get
            {
                return true;
            }
        }

        public override int LibraryID
        {
            get
            {
                // Same ID that CNSP35System and CSimulationMaxPositionsPerBar pass to
                // InitializeDescription.
                return 225;
            }
        }

        public override string Name
        {
            get
            {
                return "NSP-35";
            }
        }
    }
    
}
