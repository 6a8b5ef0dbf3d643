' Contract with Initialize, Terminate and RunAnalysis; the analysis can be forced or limited to
' the current list.
Imports System.Runtime.InteropServices

<GuidAttribute("427153E1-52E2-45F5-B734-E41D8BE34EC0")> _
Public Interface IDSSManager
    Sub Initialize()
    Sub Terminate()
    Sub RunAnalysis(ByVal bCurrentFLListOnly As Boolean, ByVal bForce As Boolean)
End Interface
