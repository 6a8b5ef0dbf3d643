' Launcher contract: PreInit receives the application path and command-line text before LaunchVT
' is handed the library object.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("1FC5F717-C321-4BA5-BC4F-C3396EA4DF2C")> Public Interface IVTLaunch
    Sub PreInit(ByVal sAppPath As String, ByVal sCommandArgs As String)
    Function LaunchVT(ByVal oLib As IVTEXE) As Boolean
End Interface
