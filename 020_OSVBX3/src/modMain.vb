''' <summary>
''' Holds the project's short name, namespace name and log file name as shared constants.
''' </summary>
Module modMain
    
    
    Friend Const PROJECT_NAME As String = "VBX3"
    
    Friend Const PROJECT_NAME_SHORT As String = "VBX3"
    
    Friend Const PROJECT_NAMESPACE As String = "OSVBX3"
    
    Friend Const LOGFILE As String = "OT.log"
    
End Module
