Option Strict Off
Option Explicit On

''' <summary>
''' Holds the trace file name shared across this library.
''' </summary>
Module modGeneral
    Public Const VBTRACETXTFILE As String = "AdvancedCycleTrader.txt"      'defines the name of the VB trace textfile
End Module
