' Disposable service whose Notify and UnNotify register and unregister INSAnalyzeNotify listeners.
Option Explicit On

Imports System.Runtime.InteropServices

<Runtime.InteropServices.Guid("FF8DDEDC-3F3D-4C9D-AFCB-31B8BCBCE022")>
Public Interface IAnalyzeManager
  Inherits IDisposable
  Sub Notify(ByVal oNotify As INSAnalyzeNotify)
  Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)

End Interface
