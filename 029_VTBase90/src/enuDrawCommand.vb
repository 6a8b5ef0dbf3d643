''' <summary>
''' Numbers the drawing tools and chart actions a user can pick, 0 through 35 without gaps, with 0
''' as the plain pointer. Many names mirror enuGraphType, but the numbers often differ: Support is 1
''' here and 5 there, Text 9 here and 1 there.
''' </summary>
<System.Runtime.InteropServices.Guid("1641F520-1E73-49B7-8CC3-A06F176B9233")> _
Public Enum enuDrawCommand
    enuDrawPointer = 0
    enuDrawSupport = 1
    enuDrawRay = 2
    enuDrawLine = 3
    enuDrawSegment = 4
    enuDrawAlert = 5
    enuDrawEights = 6
    enuDrawFibonacciRetracement = 7
    enuDrawRewardRisk = 8
    enuDrawText = 9
    enuDrawLongSignal = 10
    enuDrawShortSignal = 11
    enuDrawReinforcingLongSignal = 12
    enuDrawReinforcingShortSignal = 13
    enuDrawDelete = 14
    enuDrawPriceMagnet = 15
    enuDrawProp = 16
    enuDrawPublish = 17
    enuDrawFulcrum = 18
    ''' <summary>
    ''' RegressionChannel is 19 here but 20 in enuGraphType, and Pitchfork swaps the other way.
    ''' </summary>
    enuRegressionChannel = 19
    enuPitchfork = 20
    enuFibonacciArc = 21
    enuGannFan = 22
    enuTironeLevels = 23
    enuDrawCycleLines = 24
    enuDrawFibonacciExt = 25
    enuDrawArc = 26
    enuDrawEllipse = 27
    enuDrawRectangle = 28
    enuDrawParallelLines = 29
    enuDrawVLine = 30
    enuDrawArrow = 31
    enuDrawTarget = 32
    enuDrawInRange = 33
    enuDrawOutRange = 34
    enuDrawSineWave = 35
End Enum
