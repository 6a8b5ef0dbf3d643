Option Strict On
Option Explicit On

''' <summary>
''' Module-wide settings for the library.
''' </summary>
Friend Module modGeneral
    ' The name of the internal trace file.
    Public Const VBTRACETXTFILE As String = "AdvancedCycleTraderTwo.txt"
End Module
