''' <summary>
''' Holds the project names, namespace and log file name as constants.
''' </summary>
Module modMain
    Friend Const PROJECT_NAME As String = "Welvovex Library"
    Friend Const PROJECT_NAME_SHORT As String = "Welvovex"
    Friend Const PROJECT_NAMESPACE As String = "OSWelvovex"
    Friend Const LOGFILE As String = "OT.log"
End Module
