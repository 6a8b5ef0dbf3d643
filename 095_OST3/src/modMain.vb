' Defines the project name, namespace and log file name as constants visible only inside this
' assembly.
Option Strict On
Option Explicit On
Imports EldeLin

Module modMain
    Friend Const PROJECT_NAME As String = "T3"
    Friend Const PROJECT_NAME_SHORT As String = "T3"
    Friend Const PROJECT_NAMESPACE As String = "OST3"
    Friend Const LOGFILE As String = "OT.log"

End Module
