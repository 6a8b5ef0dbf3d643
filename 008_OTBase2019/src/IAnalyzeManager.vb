' Disposable manager that registers and unregisters INSAnalyzeNotify sinks through Notify and
' UnNotify.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("6EF22251-BA24-40D9-8A9A-CE839A9902AE")> _
Public Interface IAnalyzeManager
    Inherits IDisposable

    Sub Notify(ByVal oNotify As INSAnalyzeNotify)
    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)


End Interface
