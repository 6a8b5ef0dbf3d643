''' <summary>
''' Holds the project's name, short name, namespace and log file name constants.
''' </summary>
Module modMain
	Friend Const PROJECT_NAME As String = "Trendline Break Systems 3 Library"
	Friend Const PROJECT_NAME_SHORT As String = "TLBSystems3"
	Friend Const PROJECT_NAMESPACE As String = "OSTLBSystems3"
	Friend Const LOGFILE As String = "OT.log"
End Module
