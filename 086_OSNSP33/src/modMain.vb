' Project-wide naming constants: full and short names, the namespace, and the log file name.
#Region " Private Imports "

Imports EldeLin.modOTError

#End Region

Module modMain

#Region " Public Constants "

    ' project related
    Friend Const PROJECT_NAME As String = "NSP-33 Library"
    Friend Const PROJECT_NAME_SHORT As String = "NSP33"
    Friend Const PROJECT_NAMESPACE As String = "OSNSP33"
    Friend Const LOGFILE As String = "OT.log"

#End Region

End Module
