' Declares the trace text file name used by this library.
#Region "Option Statements"

Option Strict On
Option Explicit On
Option Infer Off

#End Region


Friend Module modGeneral

    Public Const VBTRACETXTFILE As String = "FibonacciTrader.txt"


End Module
