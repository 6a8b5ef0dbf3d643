' Declares paired Initialize and Terminate calls around RunAnalysis, which takes two Boolean
' options.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("5508F09B-1EF1-4252-B60A-E60EBB2E50FF")> Public Interface IDSSManager
    Sub Initialize()
    Sub Terminate()
    Sub RunAnalysis(ByVal bCurrentFLListOnly As Boolean, ByVal bForce As Boolean)

End Interface
