Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Represents a specific method or methodology used for shutting down a program.
''' </summary>
<Guid("3BDDD1B3-3332-4DC5-8210-9AB0FF700FE8")> _
Public Enum enumShutdownMethod
    ''' <summary>
    ''' Numbered by position from 0; enuFileExit is the default value.
    ''' </summary>
    enuFileExit
    enuExitOT
    enuUnload
    enuEnd
    enuExitProcess
    enuWMCLOSE
End Enum
