''' <summary>
''' Holds Friend constants for the project's full, short and namespace names and the log file name.
''' </summary>
Module modMain

  Friend Const PROJECT_NAME As String = "Ultimate Indicator Suite Library"
  Friend Const PROJECT_NAME_SHORT As String = "UltimateIndicatorSuite"
  Friend Const PROJECT_NAMESPACE As String = "OSUltimateIndicatorSuite"

  Friend Const LOGFILE As String = "OT.log"
End Module
