' Registers and unregisters INSAnalyzeNotify listeners, and is disposable through IDisposable.
Imports System.Runtime.InteropServices

<GuidAttribute("8723CE05-C1DF-4C57-9D53-3463FA6A7C06")> _
Public Interface IAnalyzeManager
  Inherits IDisposable

  Sub Notify(ByVal oNotify As INSAnalyzeNotify)
  Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)

End Interface
