''' <summary>
''' Holds the project's names, namespace and log-file name as friend string constants.
''' </summary>
Friend Module modMain
	Friend Const PROJECT_NAME As String = "GapTrader Library"
	Friend Const PROJECT_NAME_SHORT As String = "GapTrader"
	Friend Const PROJECT_NAMESPACE As String = "OSGapTrader"
	Friend Const LOGFILE As String = "OT.log"

End Module
