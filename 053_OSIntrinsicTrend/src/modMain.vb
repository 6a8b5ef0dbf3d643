' Friend constants naming the project, its short form, its namespace and the log file.
Option Strict Off
Option Explicit On
Module modMain

  Friend Const PROJECT_NAME As String = "Intrinsic Trend Library"
  Friend Const PROJECT_NAME_SHORT As String = "IntrinsicTrend"
  Friend Const PROJECT_NAMESPACE As String = "OSIntrinsicTrend"
  Friend Const LOGFILE As String = "OT.log"

End Module
