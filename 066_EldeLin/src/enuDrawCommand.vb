' Drawing commands, one per chart tool, numbered implicitly from enuDrawPointer at 0 to
' enuDrawEightsAlert at 37.
Option Explicit On
Option Strict On

''' <summary>
''' Values depend only on member order, so moving or inserting a line renumbers every member after
''' it.
''' </summary>
<System.Runtime.InteropServices.Guid("FDACED75-2013-4B9C-8EC1-0D122D4BCF24")> Public Enum enuDrawCommand

    enuDrawPointer
    enuDrawSupport
    enuDrawRay
    enuDrawLine
    enuDrawSegment
    enuDrawAlert
    enuDrawEights
    enuDrawFibonacciRetracement
    enuDrawRewardRisk
    enuDrawText
    enuDrawLongSignal
    enuDrawShortSignal
    enuDrawReinforcingLongSignal
    enuDrawReinforcingShortSignal
    enuDrawDelete
    enuDrawPriceMagnet
    enuDrawProp
    enuDrawPublish
    enuDrawFulcrum
    ''' <summary>
    ''' These names drop the Draw prefix but still take the next value in sequence, 19 here, like
    ''' the rest.
    ''' </summary>
    enuRegressionChannel
    enuPitchfork
    enuFibonacciArc
    enuGannFan
    enuTironeLevels
    enuDrawCycleLines
    enuDrawFibonacciExt
    enuDrawArc
    enuDrawEllipse
    enuDrawRectangle
    enuDrawParallelLines
    enuDrawVLine
    enuDrawArrow
    enuDrawTarget
    enuDrawInRange
    enuDrawOutRange
    enuDrawSineWave
    enuDrawSupResAlert
    enuDrawEightsAlert

End Enum
