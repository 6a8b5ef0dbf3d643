''' <summary>
''' Holds the project's display names, namespace and log file name as constants.
''' </summary>
Module modMain

    ' General definitions
    Friend Const PROJECT_NAME As String = "Darvas Box Library"
    Friend Const PROJECT_NAME_SHORT As String = "DBox"
    Friend Const PROJECT_NAMESPACE As String = "OSDBox"

    Friend Const LOGFILE As String = "OT.log"

End Module
