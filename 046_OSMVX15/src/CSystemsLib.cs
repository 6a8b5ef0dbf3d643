/*
 * Gives the EldeLin library base a fixed numeric ID and display name, and hands error setup to the
 * shared EldeLin module.
 */
namespace OSMVX15
{
    public class CSystemsLib : EldeLin.CLibraryBase
    {
        /// <summary>
        /// Being a constant, callers can read this ID without an instance; LibraryID returns the
        /// same value.
        /// </summary>
        public const int gnLibraryID = 260;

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
                return "MVX-15";
            }
        }

        /// <summary>
        /// Passes both arguments unchanged to the shared EldeLin error setup.
        /// </summary>
        public override void InitError(string sPath, string sLogFile)
        {
            EldeLin.modOTError.InitError(sPath, sLogFile);
        }
    }
}
