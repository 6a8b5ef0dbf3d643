''' <summary>
''' Project-wide constants for naming, the namespace and the log file.
''' </summary>
Friend Module modMain
    Friend Const PROJECT_NAME As String = "CTX1"
    Friend Const PROJECT_NAME_SHORT = "CTX1"
    Friend Const PROJECT_NAMESPACE = "OSCTX1"

    Friend Const LOGFILE As String = "OT.log"

End Module
