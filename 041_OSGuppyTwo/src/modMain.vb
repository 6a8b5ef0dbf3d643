' Defines project name, short name, namespace and log-file name constants for use inside the
' assembly.
Option Explicit On
Option Strict On

Module modMain

    Friend Const PROJECT_NAME As String = "Guppy 2 Library"
    Friend Const PROJECT_NAME_SHORT As String = "Guppy2"

    Friend Const PROJECT_NAMESPACE As String = "OSGuppy2"

    Friend Const LOGFILE As String = "OT.log"

End Module
