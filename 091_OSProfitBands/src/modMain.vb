' Holds the project-wide name, namespace and log file name constants for the library.
Option Strict On
Option Explicit On

Imports System

Module modMain
    Friend Const PROJECT_NAME As String = "ProfitBands Library"
    Friend Const PROJECT_NAME_SHORT As String = "ProfitBands"
    Friend Const PROJECT_NAMESPACE As String = "OSProfitBands"
    Friend Const LOGFILE As String = "OT.log"
End Module
