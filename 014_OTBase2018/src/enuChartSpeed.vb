' Analysis depth choices, numbered 1 to 4, from the entire chart down to focus-list signals only.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("D025DBD2-EC03-4683-932C-313C6F1C4DAB")> _
Public Enum enuChartSpeed
    enuAnalyzeEntireChart = 1
    enuVoteLineOnly
    enuCacheSignals
    enuFocusListSignalOnly
End Enum
