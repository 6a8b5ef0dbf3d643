using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace OSTrendBreak {
    
    
    [Microsoft.VisualBasic.CompilerServices.StandardModule()]
    internal sealed class modGeneral {
        
        /// <summary>
        /// Holds the lowest finite float value as a named floor constant.
        /// </summary>
        public const float FLT_FLOOR = -3.4028235E+38f;
    }
}
