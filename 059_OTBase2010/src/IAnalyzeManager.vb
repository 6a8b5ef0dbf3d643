' Disposable manager whose Notify and UnNotify add and remove an INSAnalyzeNotify sink.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("2262879A-B96F-4A5C-A7E4-360ABC2DDC5E")> _
Public Interface IAnalyzeManager
    Inherits System.IDisposable

    Sub Notify(ByVal oNotify As INSAnalyzeNotify)
    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)

End Interface
