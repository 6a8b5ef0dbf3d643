Option Strict Off
Option Explicit On

Friend Module modConstants

    Friend Const PROJECT_NAME As String = "Exchange Manager Library"
    Friend Const PROJECT_NAME_SHORT As String = "ExchangeMgr"
    ''' <summary>
    ''' Equals the name of the Namespace block that encloses these modules.
    ''' </summary>
    Friend Const PROJECT_NAMESPACE As String = "OSExchangeMgr"

    ' Version numbers of the ExchangeInfo database that CheckDatabaseVersion upgrades from.
    Friend Const DBExInfoVersion2007PR4D As String = "OT2007 PR4D"
    Friend Const DBExInfoVersion2008PR2D As String = "OT2008 PR2D"
    Friend Const DBExInfoVersion2008PR3C As String = "OT2008 PR3C"

    Friend Const PROJECT_ASSEMBLY_KEY As String = "Z:\VB60\Dlls\ExchangeMgr.snk"        'Used for finding public key with `sn -Tp`...

End Module
