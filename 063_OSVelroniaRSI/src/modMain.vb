''' <summary>
''' Names and log file constants that identify this library project.
''' </summary>
Module modMain
    Friend Const PROJECT_NAME As String = "Velronia RSI Library"
    Friend Const PROJECT_NAME_SHORT As String = "VelroniaRSI"
    Friend Const PROJECT_NAMESPACE As String = "OSVelroniaRSI"
    Friend Const LOGFILE As String = "OT.log"

End Module
