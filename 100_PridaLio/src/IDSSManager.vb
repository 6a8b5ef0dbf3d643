' Service with Initialize, Terminate and a RunAnalysis taking list-only and force flags.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms

<Guid("91DB676D-35FC-4859-A8F6-662818F6BA44")>
Public Interface IDSSManager

  Sub Initialize()
  Sub Terminate()
  Sub RunAnalysis(ByVal bCurrentFLListOnly As Boolean, ByVal bForce As Boolean)

End Interface
