' Disposable COM-visible manager that registers and unregisters INSAnalyzeNotify listeners through
' Notify and UnNotify.
Imports System.Runtime.InteropServices
<Guid("39F70FB5-0AAD-4295-8E25-61D67A64DAA7")> _
Public Interface IAnalyzeManager
    Inherits IDisposable
    Sub Notify(ByVal oNotify As INSAnalyzeNotify)
    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)
End Interface
