Option Strict Off
Option Explicit On

Friend Module modConstants

    Friend Const PROJECT_NAME As String = "Exchange Manager Library"
    Friend Const PROJECT_NAME_SHORT As String = "ExchangeMgr"
    ''' <summary>
    ''' Equals the name of the Namespace block that encloses these modules.
    ''' </summary>
    Friend Const PROJECT_NAMESPACE As String = "OSExchangeMgr"

    Friend Const PROJECT_ASSEMBLY_KEY As String = "Z:\VB60\Dlls\ExchangeMgr.snk"        'Used for finding public key with `sn -Tp`...

End Module
