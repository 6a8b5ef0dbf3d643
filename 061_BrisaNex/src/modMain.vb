' Holds Friend string constants naming the project, its short form, namespace and log file.
Option Explicit On
Option Strict On

Module modMain

    Friend Const PROJECT_NAME As String = "Money Zone Library"
    Friend Const PROJECT_NAME_SHORT As String = "MoneyZone"
    Friend Const PROJECT_NAMESPACE As String = "BrisaNex"

    Friend Const LOGFILE As String = "OT.log"

End Module
