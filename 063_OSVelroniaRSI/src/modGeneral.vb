''' <summary>
''' Holds the trace text file name used by this library.
''' </summary>
Module modGeneral
    Public Const VBTRACETXTFILE As String = "VelroniaRSI.txt"
End Module
