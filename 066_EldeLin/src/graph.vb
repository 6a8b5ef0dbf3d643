' Graph property identifiers and graph-object types, both with explicit values.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

''' <summary>
''' Eight consecutive values from -9999 to -9992, all negative and explicit.
''' </summary>
<System.Runtime.InteropServices.Guid("A804531A-A9F6-4868-82F4-DD636BCFD49E")> Public Enum enuGraphProp
  enuGraphPropChartZone = -9999
  enuGraphPropDataPeriod = -9998
  enuGraphPropDataCompression = -9997
  ''' <summary>
  ''' Unlike its neighbours this name lacks the Prop part, but it belongs to the same consecutive
  ''' run at -9996.
  ''' </summary>
  enuGraphType = -9996
  enuGraphActive = -9995
  enuGraphPoints = -9994
  enuGraphTPExchange = -9993
  enuGraphPropShowAcrossAllTimeframes = -9992
End Enum

''' <summary>
''' Explicit values 0 to 36 with no gaps; enuGraphTypeOther is 0 and the default.
''' </summary>
<Guid("738ED214-5257-4B39-8F53-7F2A657B5F40")> Public Enum enuGraphType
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
  enuGraphTypeSineWave = 35
  ''' <summary>
  ''' A member added after this line without a value would take 37.
  ''' </summary>
  enuGraphTypeTradePlotManager = 36

End Enum
