''' <summary>
''' Collects project naming constants and the log file name for use within this assembly.
''' </summary>
Friend Module modMain
    Friend Const PROJECT_NAME As String = "Divergence Trading Module Library"
    Friend Const PROJECT_NAME_SHORT As String = "DivergenceTradingModule"
    Friend Const PROJECT_NAMESPACE As String = "OSDivergenceTradingModule"
    Friend Const LOGFILE As String = "OT.log"
End Module
