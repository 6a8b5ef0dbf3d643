' Declares a disposable registry where INSAnalyzeNotify sinks are added with Notify and removed
' with UnNotify.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("F3B0F834-FAE0-4809-9E8F-E04799BD63BD")> Public Interface IAnalyzeManager
    Inherits System.IDisposable

    Sub Notify(ByVal oNotify As INSAnalyzeNotify)
    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)

End Interface
