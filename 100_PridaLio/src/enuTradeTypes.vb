Imports System.Runtime.InteropServices

''' <summary>
''' Trade directions as bits, where Both (3) is Shorts (1) Or Longs (2).
''' </summary>
<Guid("F9FDC86C-8D28-43E6-80C5-63C9B72CD182")> Public Enum enuTradeTypes
    enuShorts = 1
    enuLongs = 2
    enuBoth = 3
End Enum
