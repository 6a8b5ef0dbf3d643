' Declares enumerations for graph object properties and graph object kinds, each with a fixed
' interop Guid.
Imports System.Runtime.InteropServices
<Guid("C85D686A-E8A2-4E33-8820-200D59958594")> _
Public Enum enuGraphProp
    enuGraphPropChartZone = -9999
    enuGraphPropDataPeriod
    enuGraphPropDataCompression
    enuGraphType
    enuGraphActive
    enuGraphPoints
End Enum

<Guid("2A032C66-2BDF-4B74-B0CF-B77DFF4BEE3A")> _
Public Enum enuGraphType
    enuGraphTypeOther = 0
    enuGraphTypeText = 1
    enuGraphTypeLine = 2
    enuGraphTypeSegment = 3
    enuGraphTypeRay = 4
    enuGraphTypeSupport = 5
    enuGraphTypeSystem = 6
    enuGraphTypeEights = 7
    enuGraphTypeAlert = 8
    enuGraphTypeSignalsArray = 9
    enuGraphTypeSignal = 10
    enuGraphTypeZigZag = 11
    enuGraphTypeFibonacciRetracement = 12
    enuGraphTypeRewardRisk = 13
    enuGraphTypePatternAssistant = 14
    enuGraphTypeChart = 15
    enuGraphTypeEquityCurve = 16
    enuGraphTypeFulcrum = 17
    enuGraphTypeStrategyFinderCurve = 18
    enuGraphTypePitchfork = 19
    enuGraphTypeRegressionChannel = 20
    enuGraphTypeFibonacciArc = 21
    enuGraphTypeGannFan = 22
    enuGraphTypeTironeLevels = 23
    enuGraphTypeCycleLines = 24
    enuGraphTypeFibonacciExt = 25
    enuGraphTypeRectangle = 26
    enuGraphTypeEllipse = 27
    enuGraphTypeArc = 28
    enuGraphTypeParallelLines = 29
    enuGraphTypeArrow = 30
    enuGraphTypeVLine = 31
    enuGraphTypeTarget = 32
    enuGraphTypeInsideRange = 33
    enuGraphTypeOutsideRange = 34
End Enum
