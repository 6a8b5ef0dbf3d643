Imports System.Runtime.InteropServices
''' <summary>
''' Names the ways the program can shut down, numbered 0 to 5.
''' </summary>
<Guid("1C5F9E4B-CEB5-4C1B-A192-A10C260EED37")> Public Enum enumShutdownMethod
    enuFileExit = 0
    enuExitOT = 1
    enuUnload = 2
    enuEnd = 3
    enuExitProcess = 4
    enuWMCLOSE = 5
End Enum
