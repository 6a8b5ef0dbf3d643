' Contract for an analysis manager that registers and removes INSAnalyzeNotify sinks and inherits
' IDisposable.
Imports OSDAO
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

<Guid("1596FC5D-880C-4C95-AC20-432E567ABA6C")> _
Public Interface IAnalyzeManager
    Inherits IDisposable

    Sub Notify(ByVal oNotify As INSAnalyzeNotify)
    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)
End Interface
