''' <summary>
''' Holds the project name constants and the log file name, shared as plain text across the project.
''' </summary>
Friend Module modMain
    Friend Const PROJECT_NAME As String = "WaveTraderTwo"
    Friend Const PROJECT_NAME_SHORT As String = "WaveTraderTwo"
    Friend Const PROJECT_NAMESPACE As String = "OSWaveTraderTwo"
    Friend Const LOGFILE As String = "OT.log"
End Module
