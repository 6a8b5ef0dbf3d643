Module modMain
    'do not change PROJECT_NAME
    Friend Const PROJECT_NAME As String = "OptionModuleTwo"
    ''' <summary>
    ''' The short name is the same as the full project name here.
    ''' </summary>
    Friend Const PROJECT_NAME_SHORT As String = "OptionModuleTwo"
    'do not change PROJECT_NAMESPACE
    Friend Const PROJECT_NAMESPACE As String = "OSOptionModuleTwo"
    ''' <summary>
    ''' The log file name, shared as a constant by the whole module.
    ''' </summary>
    Friend Const LOGFILE As String = "OT.log"
End Module
