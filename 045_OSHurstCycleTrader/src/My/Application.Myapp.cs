/*
 * Supplies the parameterless constructor for the partial MyApplication class, whose
 * ApplicationBase base is declared in MyApplication.Designer.cs.
 */
#pragma warning disable 1591

namespace OSHurstCycleTrader.My {
    
    
    [System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal partial class MyApplication
    {
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.Diagnostics.DebuggerStepperBoundaryAttribute()]
        public MyApplication()
        {
        }
    }
}

#pragma warning restore 1591
