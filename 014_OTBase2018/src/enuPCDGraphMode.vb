''' <summary>
''' Drawing modes, with zero meaning no mode and the rest counting up from 1 to 34 in declared
''' order. The order differs from enuGraphType, and Delete and the four signal modes have no
''' matching graph type, so a plain cast cannot turn one enum into the other.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("8EA373D5-1EF4-4429-8E60-A8828530D54D")> _
Public Enum enuPCDGraphMode
    enuGraphModeNone = 0
    enuGraphModeLine
    enuGraphModeSupport
    enuGraphModeSegment
    enuGraphModeRay
    enuGraphModeText
    enuGraphModeAlert
    enuGraphModeEights
    enuGraphModeLongSignal
    enuGraphModeReinforcingLongSignal
    enuGraphModeShortSignal
    enuGraphModeReinforcingShortSignal
    enuGraphModeFibonacciRetracement
    enuGraphModeRewardRisk
    enuGraphModeDelete
    enuGraphModeFulcrum
    enuGraphModePitchfork
    enuGraphModeRegressionChannel
    enuGraphModeFibonacciArc
    enuGraphModeGannFan
    enuGraphModeTironeLevels
    enuGraphModeCycleLines
    enuGraphModeFibonacciExt
    enuGraphModeArc
    enuGraphModeEllipse
    enuGraphModeRectangle
    enuGraphModeParallelLines
    enuGraphModeVLine
    enuGraphModeArrow
    enuGraphModeTarget
    enuGraphModeInRange
    enuGraphModeOutRange
    enuGraphModeSineWave
    ''' <summary>
    ''' The two alert variants come last at 33 and 34, apart from enuGraphModeAlert at 6.
    ''' </summary>
    enuGraphModeSupResAlert
    enuGraphModeEightsAlert

End Enum
