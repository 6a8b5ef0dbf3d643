' Friend constants for the library's full and short names, its namespace and its log file name.
Option Explicit On

Module modMain

#Region " Public library constants "

    Friend Const PROJECT_NAME As String = "Guppy Library"
    Friend Const PROJECT_NAME_SHORT As String = "GMMA"
    Friend Const PROJECT_NAMESPACE As String = "OSGMMA"
    Friend Const LOGFILE As String = "OT.log"

#End Region

End Module
