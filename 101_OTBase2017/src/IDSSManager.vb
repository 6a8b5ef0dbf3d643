' Declares Initialize, Terminate and RunAnalysis, which takes two Boolean flags,
' bCurrentFLListOnly and bForce.
Imports System.Runtime.InteropServices

<Guid("986B62B6-634E-4AE2-94BE-F797562C2EB4")> _
Public Interface IDSSManager
    Sub Initialize()
    Sub Terminate()
    Sub RunAnalysis(ByVal bCurrentFLListOnly As Boolean, ByVal bForce As Boolean)
End Interface
