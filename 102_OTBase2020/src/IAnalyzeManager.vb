' Disposable registry that adds INSAnalyzeNotify sinks through Notify and drops them through
' UnNotify.
Option Explicit On

<System.Runtime.InteropServices.Guid("52A22F75-75BB-4E73-8CEA-75D8597FB43E")> Public Interface IAnalyzeManager
    Inherits IDisposable

    Sub Notify(ByVal oNotify As INSAnalyzeNotify)
    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)

End Interface
