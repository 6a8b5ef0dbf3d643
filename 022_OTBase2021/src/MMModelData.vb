' Declares COM-visible enums for field data types, graphic object types, combinable grid flags and
' group voting methods.
Imports System.Runtime.InteropServices

<GuidAttribute("E73F93C8-0073-40F6-95FE-3B548A376D96")>
Public Enum enuFieldType
    ''' <summary>
    ''' Implicit values run from 0 to 6; enuFieldTypeAutoPrune is set to 7 explicitly, the same
    ''' number the implicit count would give.
    ''' </summary>
    enuFieldTypeString
    enuFieldTypeDate
    enuFieldTypeBoolean
    enuFieldTypeLong 'long
    enuFieldTypeSingle 'single
    enuFieldTypeDouble 'Double
    enuFieldTypeBinary
    enuFieldTypeAutoPrune = 7
End Enum

<GuidAttribute("3BE60819-1539-4D9F-AA44-AF37291C7B00")>
Public Enum enuGraphType
    ''' <summary>
    ''' The explicit 1 on Text starts the count, so enuGraphTypeLine is 2 and
    ''' enuGraphTypeTradePlotManager is 36. This order differs from enuPCDGraphMode and
    ''' enuDrawCommand.
    ''' </summary>
    enuGraphTypeOther = 0
    enuGraphTypeText = 1
    enuGraphTypeLine
    enuGraphTypeSegment
    enuGraphTypeRay
    enuGraphTypeSupport
    enuGraphTypeSystem
    enuGraphTypeEights
    enuGraphTypeAlert
    enuGraphTypeSignalsArray
    enuGraphTypeSignal
    enuGraphTypeZigZag
    enuGraphTypeFibonacciRetracement
    enuGraphTypeRewardRisk
    enuGraphTypePatternAssistant
    enuGraphTypeChart
    enuGraphTypeEquityCurve
    enuGraphTypeFulcrum
    enuGraphTypeStrategyFinderCurve
    enuGraphTypePitchfork
    enuGraphTypeRegressionChannel
    enuGraphTypeFibonacciArc
    enuGraphTypeGannFan
    enuGraphTypeTironeLevels
    enuGraphTypeCycleLines
    enuGraphTypeFibonacciExt
    enuGraphTypeRectangle
    enuGraphTypeEllipse
    enuGraphTypeArc
    enuGraphTypeParallelLines
    enuGraphTypeArrow
    enuGraphTypeVLine
    enuGraphTypeTarget
    enuGraphTypeInsideRange
    enuGraphTypeOutsideRange
    enuGraphTypeSineWave
    enuGraphTypeTradePlotManager
End Enum

<GuidAttribute("076B7574-4A22-4059-8CAD-CB161F9B084E")>
Public Enum enuFLGrid
    ''' <summary>
    ''' These are single-bit hex flags (1, 2, 4, 8, 16, 32) that can be combined, e.g. GRID_FOCUS Or
    ''' GRID_WATCH = &amp;H11.
    ''' </summary>
    GRID_FOCUS = &H1
    GRID_EASY = &H2
    GRID_USER = &H4
    GRID_WORDEN = &H8
    GRID_WATCH = &H10
    GRID_GROUP = &H20
End Enum

<GuidAttribute("137B2561-83AF-4ADE-B006-6E639F8ECA63")>
Public Enum enuGroupVotingMethod
    ''' <summary>
    ''' The count starts at 1, so enuAll is 2 and enuPercentage is 3.
    ''' </summary>
    enuMajority = 1
    enuAll
    enuPercentage
End Enum
