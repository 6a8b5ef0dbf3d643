/*
 * Describes this library to the host: it gives its display name and a library ID of 0. It also
 * hands error logging setup to the shared EldeLin error module.
 */
using EldeLin;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace OSTrendBreak
{
    public class CSystemsLib : CLibraryBase
    {
        
        // Methods
        
        [System.Diagnostics.DebuggerNonUserCode()]
        public CSystemsLib()
        {
        }

        /// <summary>
        /// Sends the path and log file name straight on to modOTError, so errors from this library
        /// go to the log that module keeps.
        /// </summary>
        public override void InitError(string sPath, string sLogFile)
        {
            EldeLin.modOTError.InitError(sPath, sLogFile);
        }

        // Properties
        public override int LibraryID
        {
            get
            {
                return 0;
            }
        }

        public override string Name
        {
            get
            {
                return "Trend Break Rule";
            }
        }
    }

}
