' Starts, stops and runs analysis, optionally forced or limited to the current list.
Option Explicit On

Imports System.Runtime.InteropServices


<Guid("584BB1C7-EB37-45AF-B737-C668B8DD2B39")>
Public Interface IDSSManager
    Sub Initialize()
    Sub Terminate()
    Sub RunAnalysis(ByVal bCurrentFLListOnly As Boolean, ByVal bForce As Boolean)
End Interface
