' Defines project-wide naming constants: full and short display names, the namespace string and
' the log file name.
Option Strict Off
Option Explicit On

Module modMain

	'----------------------------------------------------------------------
	Friend Const PROJECT_NAME As String = "Fulcrum System Library"
	Friend Const PROJECT_NAME_SHORT As String = "Fulcrum"
	''' <summary>
	''' Kept as a plain string, apart from the display names.
	''' </summary>
	Friend Const PROJECT_NAMESPACE As String = "OSFulcrum"

	'----------------------------------------------------------------------
	Friend Const LOGFILE As String = "OT" & ".log"
End Module
