#pragma warning disable 1591

namespace OSFVE.My {
    
    /// <summary>
    /// Supports the application&#39;s specialized behaviors.
    /// </summary>
    /// <remarks>This class is available only in the My.Application object.</remarks>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "10.0.0.0")]
    internal class MyApplication : global::Microsoft.VisualBasic.ApplicationServices.ApplicationBase {
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public MyApplication() {
        }
    }
}
#pragma warning restore 1591
