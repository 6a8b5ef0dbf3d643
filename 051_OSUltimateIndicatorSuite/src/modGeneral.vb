''' <summary>
''' Defines a public constant naming the trace text file.
''' </summary>
Module modGeneral

Public Const VBTRACETXTFILE As String = "UltimateIndicatorSuite.txt"

End Module
