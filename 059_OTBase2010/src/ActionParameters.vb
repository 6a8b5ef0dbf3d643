' Declares two enumerations with fixed interop Guids. The enuChartSpeed members after the first
' count up from 1, giving 2, 3 and 4.
Imports System.Runtime.InteropServices
<Guid("CF6642E7-F106-4AA4-833D-1BE23FB15A5C")> _
Public Enum enuAnalyzedStrategies
    enuNone = 0
    enuAll = 1
    enuSpecified = 2
End Enum

<Guid("BA7AACBA-4C87-4A6C-A28E-082B5AF5BEDC")> _
Public Enum enuChartSpeed
    enuAnalyzeEntireChart = 1
    enuVoteLineOnly
    enuCacheSignals
    enuFocusListSignalOnly
End Enum
