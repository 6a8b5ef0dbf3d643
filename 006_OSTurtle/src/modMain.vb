''' <summary>
''' Holds the project's display names, namespace name and log file name as constants.
''' </summary>
Module modMain

    Friend Const PROJECT_NAME As String = "TurtleTrader"
    Friend Const PROJECT_NAME_SHORT As String = "TurtleTrader"
    Friend Const PROJECT_NAMESPACE As String = "OSTurtleTrader"
    Friend Const LOGFILE As String = "OT.log"

End Module
