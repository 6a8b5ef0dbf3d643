' Holds the project's display names, namespace string and log file name as Friend constants,
' readable only from within this assembly.
Option Strict On
Option Explicit On

Friend Module modMain

    'Project basic information
    Friend Const PROJECT_NAME As String = "Advanced Cycle Trader Two Library"
    Friend Const PROJECT_NAME_SHORT As String = "AdvancedCycleTrader2"
    Friend Const PROJECT_NAMESPACE As String = "OSAdvancedCycleTrader2"

    'Trace file.
    Friend Const LOGFILE As String = "OT.log"

End Module
