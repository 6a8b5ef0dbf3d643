' Runs a manager through Initialize and Terminate, with RunAnalysis taking two Boolean options in
' between.
Imports System.Runtime.InteropServices

<Guid("FB7525C9-14B3-4D02-9424-4B2984EFB0AA")>
Public Interface IDSSManager
    Sub Initialize()
    Sub Terminate()
    Sub RunAnalysis(ByVal bCurrentFLListOnly As Boolean, ByVal bForce As Boolean)
End Interface
