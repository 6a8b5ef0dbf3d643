' Holds the project-wide name constants and the log file name.
Option Explicit On
Option Strict On

Module modMain

  Friend Const PROJECT_NAME As String = "Swing-13"
  Friend Const PROJECT_NAME_SHORT As String = "Swing-13"
  Friend Const PROJECT_NAMESPACE As String = "OSSwing-13"
  Friend Const LOGFILE As String = "OT.log"

End Module
