''' <summary>
''' Enumerates the drawing commands as implicitly numbered members, with a fixed GUID so COM interop
''' sees the same type identity across builds.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("43FD6B2E-6C55-4C1E-93B5-CDACD9C1AE34")> _
Public Enum enuDrawCommand
    ''' <summary>
    ''' Implicit values run from 0 (enuDrawPointer) to 37 (enuDrawEightsAlert). The order differs
    ''' from enuPCDGraphMode, where Support is 2, not 1.
    ''' </summary>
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
    ''' Values are positional, so this member is 19; inserting or reordering anything above shifts
    ''' every later value and changes what stored integers mean.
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
    ''' <summary>
    ''' A member appended after this one takes 38, leaving existing values unchanged.
    ''' </summary>
    enuDrawEightsAlert

End Enum
