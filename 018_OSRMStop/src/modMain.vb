' Keeps the project's full name, short name and namespace as string constants visible only within
' this assembly.
Option Strict On
Option Explicit On


Module modMain
    Friend Const PROJECT_NAME As String = "RMStop Library"
    Friend Const PROJECT_NAME_SHORT As String = "RMStop"
    Friend Const PROJECT_NAMESPACE As String = "OSRMStop"

End Module
