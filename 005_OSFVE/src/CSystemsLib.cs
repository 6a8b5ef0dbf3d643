/*
 * Library entry for the collection named "Finite Volume Element". It reports ID 0 and passes
 * error-log setup straight to modOTError.InitError with the same path and log file.
 */
using EldeLin;

namespace OSFVE
{
    public class CSystemsLib : CLibraryBase
    {
        //***** Class Constructor *****
        public CSystemsLib(): base()
        {
        }
        
        //***** InitError - Inherited() *****
        public override void InitError(string sPath, string sLogFile)
        {
            modOTError.InitError(sPath, sLogFile);
        }
        
        //***** LibraryID - Inherited *****
        public override int LibraryID
        {
            get
            {
                return 0;
            }
        }

        //***** Name - Inherited *****
        public override string Name
        {
            get
            {
                return "Finite Volume Element";
            }
        }
    }
}
