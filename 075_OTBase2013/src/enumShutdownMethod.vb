''' <summary>
''' Shutdown methods numbered 0 to 5, with FileExit 0 and WMCLOSE 5.
''' </summary>
<System.Runtime.InteropServices.Guid("31055488-3375-4CC2-BD08-4F0E80C9BD80")> _
Public Enum enumShutdownMethod
    enuFileExit = 0
    enuExitOT
    enuUnload
    enuEnd
    enuExitProcess
    enuWMCLOSE 'Windows messaging close
End Enum
