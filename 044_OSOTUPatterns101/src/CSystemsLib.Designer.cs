#pragma warning disable 1591

namespace OSOTUPatterns101 {
    
    
    /// <summary>
    /// This class represents the system library.
    /// </summary>
    public class CSystemsLib : EldeLin.CLibraryBase {
        public const int gnLibraryID = 0;
        
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public CSystemsLib() : 
                base() {
        }
        
        public override string Name {
            get {
                return "OTU Patterns 101";
            }
        }
        
        public override int LibraryID {
            get {
                return gnLibraryID;
            }
        }
        
        public override void InitError(string sPath, string sLogFile) {
            EldeLin.modOTError.InitError(sPath, sLogFile);
        }
    }
}

#pragma warning restore 1591
