' Shared assembly state; goIDE must be set before modSDKWrapper.Compile, which calls into it.
Imports ELDELIN

Public Module modGlobals

    Public goIDE As CIDE

    Friend Const INI_TABLE As String = "INI"
    Friend Const LIBRARY_NAME As String = "Criteria Library"

    Friend gnAppWindow As System.IntPtr

    Public Const OPTIONSTRICT As Boolean = False

End Module
