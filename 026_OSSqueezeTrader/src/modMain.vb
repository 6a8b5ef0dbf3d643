''' <summary>
''' Holds the project's name constants and log file name, shared as Friend constants within the
''' assembly.
''' </summary>
Module modMain
	Friend Const PROJECT_NAME As String = "SqueezeTrader"
	Friend Const PROJECT_NAME_SHORT As String = "SqueezeTrader"
	Friend Const PROJECT_NAMESPACE As String = "OSSqueezeTrader"

	Friend Const LOGFILE As String = "OT.log"
End Module
