/*
 * Identifies the Position Trader system library to its host, reporting the fixed library ID 243
 * and a display name, and forwarding error-log setup to modOTError.
 */
using OSPositionTrader.My;
using EldeLin;
using System.Runtime.CompilerServices;
namespace OSPositionTrader
{
    public class CSystemsLib : CLibraryBase
    {
        public const int gnLibraryID = 243;

        public override void InitError(string sPath, string sLogFile)
        {
            modOTError.InitError(sPath, sLogFile);
        }

        public override int LibraryID
        {
            get
            {
                return gnLibraryID;
            }
        }

        public override string Name
        {
            get
            {
                return "Position Trader";
            }
        }
    }
}
