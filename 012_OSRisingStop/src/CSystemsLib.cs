/*
 * Describes the library to its base class: error-log setup is passed to modOTError, and it reports
 * ID 0 and the name Rising Stop.
 */
#pragma warning disable 0219
#pragma warning disable 0168

namespace OSRisingStop
{
    public class CSystemsLib : EldeLin.CLibraryBase
    {
        public override void InitError(string sPath, string sLogFile)
        {
            EldeLin.modOTError.InitError(sPath, sLogFile);
        }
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
                return "Rising Stop";
            }
        }
    }
}
