Imports System.Runtime.InteropServices

''' <summary>
''' Chart analysis mode: the entire chart, the vote line only, cached signals, or focus-list signals
''' only.
''' </summary>
<Guid("BA6170FC-4750-4713-A379-F3C1F70C4E65")> _
Public Enum enuChartSpeed As Integer
    enuAnalyzeEntireChart = 1
    enuVoteLineOnly = 2
    enuCacheSignals = 3
    enuFocusListSignalOnly = 4
End Enum
