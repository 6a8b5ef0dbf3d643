''' <summary>
''' Holds the project's name, short name, namespace and log file name as constants.
''' </summary>
Friend Module modMain
    Friend Const PROJECT_NAME As String = "RS1"
    Friend Const PROJECT_NAME_SHORT As String = "RS1"
    Friend Const PROJECT_NAMESPACE As String = "OSRS1"
    Friend Const LOGFILE As String = "OT.log"
End Module
