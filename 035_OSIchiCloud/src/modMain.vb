'
'   Description:    Main code file.
'

Module modMain

    ''' <summary>
    ''' Names identifying this library, plus the log file name in LOGFILE.
    ''' </summary>
    Friend Const PROJECT_NAME As String = "Ichimoku Library"
    Friend Const PROJECT_NAME_SHORT As String = "Ichimoku"
    Friend Const PROJECT_NAMESPACE As String = "OSIchimoku"

    Friend Const LOGFILE As String = "OT.log"

End Module
