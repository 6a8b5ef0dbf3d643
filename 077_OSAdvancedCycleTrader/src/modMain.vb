Option Strict Off
Option Explicit On

Imports EldeLin

''' <summary>
''' Module holding constants and variables needed project-wide.
''' </summary>
Module modMain
    Friend Const PROJECT_NAME As String = "Advanced Cycle Trader Library"
    Friend Const PROJECT_NAME_SHORT As String = "AdvancedCycleTrader"
    ''' <summary>
    ''' Matches the Namespace declared in each file of this library.
    ''' </summary>
    Friend Const PROJECT_NAMESPACE As String = "OSAdvancedCycleTrader"

    Friend Const LOGFILE As String = "OT.log"      'defines the filename to be used with logfiles
End Module
