' Project-wide name constants for the engine project and its namespace.
Option Explicit On
Option Strict On

Imports EldeLin

Module modMain

    Friend Const PROJECT_NAME As String = "DataStoreEngine"
    Friend Const PROJECT_NAME_SHORT As String = "DataStoreEngine"
    Friend Const PROJECT_NAMESPACE As String = "OSDataStoreEngine"

End Module
