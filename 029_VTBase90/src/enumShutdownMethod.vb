Option Explicit On


''' <summary>
''' Lists six shutdown methods, each pinned to a value from 0 to 5.
''' </summary>
<System.Runtime.InteropServices.Guid("F035AD3B-CB9B-410F-9530-5C8FD53BE79C")> _
Public Enum enumShutdownMethod
    enuFileExit = 0
    enuExitOT = 1
    enuUnload = 2
    enuEnd = 3
    enuExitProcess = 4
    enuWMCLOSE = 5
End Enum
