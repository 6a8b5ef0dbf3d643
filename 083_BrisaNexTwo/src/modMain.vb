Module modMain

    Friend Const PROJECT_NAME As String = "Money Zone Two Library"
    Friend Const PROJECT_NAME_SHORT As String = "MoneyZone2"
    ''' <summary>
    ''' Spelled with a digit, unlike the BrisaNexTwo namespace in code.
    ''' </summary>
    Friend Const PROJECT_NAMESPACE As String = "BrisaNex2"
    Friend Const LOGFILE As String = "OT.log"

End Module
