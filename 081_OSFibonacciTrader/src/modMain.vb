' Groups the library's project names, namespace and log file name as Friend constants, visible
' only within this assembly.
#Region "Option Statements"

Option Strict On
Option Explicit On
Option Infer Off

#End Region


Friend Module modMain

#Region "File Constants"

    Friend Const PROJECT_NAME As String = "Fibonacci Trader Library"
    Friend Const PROJECT_NAME_SHORT As String = "FibonacciTrader"
    Friend Const PROJECT_NAMESPACE As String = "OSFibonacciTrader"
    Friend Const LOGFILE As String = "OT.log"

#End Region


End Module
