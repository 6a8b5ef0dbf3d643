' Provides Initialize, Terminate and RunAnalysis; RunAnalysis takes bCurrentFLListOnly and bForce
' flags.
Option Explicit On
Option Strict On

<System.Runtime.InteropServices.Guid("CD73E760-0EFB-4F09-A621-73C263E5BED2")> Public Interface IDSSManager

    Sub Initialize()
    Sub Terminate()
    Sub RunAnalysis(ByVal bCurrentFLListOnly As Boolean, ByVal bForce As Boolean)

End Interface
