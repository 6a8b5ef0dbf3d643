''' <summary>
''' Project-wide Friend constants for the library's full and short names, its namespace, and the log
''' file name.
''' </summary>
Module modMain

#Region "Public Constants"

    Friend Const PROJECT_NAME As String = "Volume Systems Library"
    Friend Const PROJECT_NAME_SHORT As String = "VolumeSystems"
    Friend Const PROJECT_NAMESPACE As String = "OSVolumeSystems"
    Friend Const LOGFILE As String = "OT.log"

#End Region


End Module
