/*
 * Describes this strategy library through CLibraryBase overrides: a fixed numeric ID and a display
 * name. Error-log setup is passed straight to modOTError.
 */
using System.Diagnostics;
using EldeLin;

namespace OSRTFuturesStrategy
{
    public class CSystemsLib : EldeLin.CLibraryBase
    {

        /// <summary>
        /// LibraryID returns this constant, so code can read the ID without an instance.
        /// </summary>
        public const int gnLibraryID = 223;

        [DebuggerNonUserCode]
        public CSystemsLib()
        {

        }

        public override void InitError(string sPath, string sLogFile)
        {
            EldeLin.modOTError.InitError(sPath, sLogFile);
        }

        public override int LibraryID
        {
            get
            {
                return CSystemsLib.gnLibraryID;
            }
        }
        public override string Name
        {
            get
            {
                return "RT Futures Strategy Suite";
            }
        }

    }

}
