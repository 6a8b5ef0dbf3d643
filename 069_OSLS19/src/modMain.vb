' Project name, namespace and log-file constants; CSystemsLib.Name returns PROJECT_NAME.
Imports EldeLin

Friend Module modMain
	Friend Const PROJECT_NAME As String = "XLS-19"
	Friend Const PROJECT_NAME_SHORT As String = "XLS19"
	Friend Const PROJECT_NAMESPACE As String = "OSXLS19"
	Friend Const LOGFILE As String = "OT.log"

End Module
