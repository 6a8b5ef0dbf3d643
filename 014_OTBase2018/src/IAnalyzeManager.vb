' Registers and unregisters analysis subscribers, and as an IDisposable it is released through
' Dispose.
Imports System.Runtime.InteropServices

<Guid("3A8E33AA-63C0-4AFE-B9CB-4FBDC8A7CFC4")>
Public Interface IAnalyzeManager
    Inherits IDisposable

    Sub Notify(ByVal oNotify As INSAnalyzeNotify)
    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)

End Interface
