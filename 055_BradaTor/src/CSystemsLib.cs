/*
 * Identifies the assembly to the host as a library. It exposes a fixed numeric ID and display name
 * and forwards error-log setup to the shared error module.
 */
using System.Windows.Forms;

namespace BradaTor
{
    public class CSystemsLib : EldeLin.CLibraryBase
    {

        // ***************************************
        // *
        // *     **** CUSTOMIZE THIS VALUE ****
        // *
        // ***************************************

        public const int gnLibraryID = 240;

        #region "Class Public Events"
        #endregion


        #region "Class Public Properties"
        #endregion


        #region "Class Constructor, Destructor, and Hidden Subroutines"
        #endregion


        #region "Library Methods, Functions, Properties"

        /// <summary>
        /// Passes the path and log file name straight through unchanged.
        /// </summary>
        public override void InitError(string sPath, string sLogFile)
        {
            EldeLin.modOTError.InitError(sPath, sLogFile);
        }

        /// <summary>
        /// Returns the gnLibraryID constant, so the ID is fixed at compile time.
        /// </summary>
        public override int LibraryID
        {
            get { return gnLibraryID; }
        }

        /// <summary>
        /// A name assigned to a library.
        /// </summary>
        public override string Name
        {
            get { return "VelveZo"; }
        }

        #endregion


        #region "Library Protected Methods"
        #endregion

    }

}
