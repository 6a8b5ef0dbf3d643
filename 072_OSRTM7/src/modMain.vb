''' <summary>
''' Project name constants, where the short name labels the stop and names the library, plus a log
''' file name.
''' </summary>
Friend Module modMain

    Friend Const PROJECT_NAME As String = "RTM7"
    Friend Const PROJECT_NAME_SHORT As String = "RTM7"
    Friend Const PROJECT_NAMESPACE As String = "OSRTM7"
    Friend Const LOGFILE As String = "OT.log"

End Module
