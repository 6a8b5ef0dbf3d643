''' <summary>
''' Values are implicit by position: enuGraphTypeOther is 0, enuGraphTypeText 1, enuGraphTypeLine 2,
''' and so on up to enuGraphTypeSineWave at 35. Inserting a member renumbers every later one. The
''' order differs from enuDrawCommand and enuPCDGraphMode. For example, Line is 2 here, 3 in
''' enuDrawCommand and 1 in enuPCDGraphMode, so convert between them by name, never by casting. This
''' type also holds kinds such as System, SignalsArray, ZigZag and Chart that have no drawing
''' command.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("2EC041F8-0111-4FA3-BA6C-89828A1AEE24")> _
Public Enum enuGraphType

    ''' <summary>
    ''' Drawing other
    ''' </summary>
    enuGraphTypeOther ' Drawing other

    ''' <summary>
    ''' Drawing type Text
    ''' </summary>
    enuGraphTypeText

    ''' <summary>
    ''' Drawing type Line
    ''' </summary>
    enuGraphTypeLine

    ''' <summary>
    ''' Drawing type Segment
    ''' </summary>
    enuGraphTypeSegment

    ''' <summary>
    ''' Drawing type Ray
    ''' </summary>
    enuGraphTypeRay

    ''' <summary>
    ''' Drawing type Support
    ''' </summary>
    enuGraphTypeSupport

    ''' <summary>
    ''' Drawing Type System
    ''' </summary>
    enuGraphTypeSystem

    ''' <summary>
    ''' Drawing type Eights
    ''' </summary>
    enuGraphTypeEights

    ''' <summary>
    ''' Drawing type Alert
    ''' </summary>
    enuGraphTypeAlert

    ''' <summary>
    ''' Drawing type Signals Array
    ''' </summary>
    enuGraphTypeSignalsArray

    ''' <summary>
    ''' Drawing type Signal
    ''' </summary>
    enuGraphTypeSignal

    ''' <summary>
    ''' Drawing type Zig Zag
    ''' </summary>
    enuGraphTypeZigZag

    ''' <summary>
    ''' Drawing type Fibonacci Retracement
    ''' </summary>
    enuGraphTypeFibonacciRetracement

    ''' <summary>
    ''' Drawing type Reward Risk
    ''' </summary>
    enuGraphTypeRewardRisk

    ''' <summary>
    ''' Drawing type Pattern Assistant
    ''' </summary>
    enuGraphTypePatternAssistant

    ''' <summary>
    ''' Drawing type Chart
    ''' </summary>
    enuGraphTypeChart

    ''' <summary>
    ''' Drawing type Equity Curve
    ''' </summary>
    enuGraphTypeEquityCurve

    ''' <summary>
    ''' Drawing type Pivot Point
    ''' </summary>
    enuGraphTypeFulcrum

    ''' <summary>
    ''' Drawing type Strategy Finder Equity Curve
    ''' </summary>
    enuGraphTypeStrategyFinderCurve

    ''' <summary>
    ''' Drawing type Pitch Fork
    ''' </summary>
    enuGraphTypePitchfork

    ''' <summary>
    ''' Drawing type Regression Channel
    ''' </summary>
    enuGraphTypeRegressionChannel

    ''' <summary>
    ''' Drawing type Fibonacci Arc
    ''' </summary>
    enuGraphTypeFibonacciArc

    ''' <summary>
    ''' Drawing type Gann Fan
    ''' </summary>
    enuGraphTypeGannFan

    ''' <summary>
    ''' Drawing type Tirone Levels
    ''' </summary>
    enuGraphTypeTironeLevels

    ''' <summary>
    ''' Drawing type Cycle Lines
    ''' </summary>
    enuGraphTypeCycleLines

    ''' <summary>
    ''' Drawing type Fibonacci Extension
    ''' </summary>
    enuGraphTypeFibonacciExt

    ''' <summary>
    ''' Drawing type Rectangle
    ''' </summary>
    enuGraphTypeRectangle

    ''' <summary>
    ''' Drawing type Ellipse
    ''' </summary>
    enuGraphTypeEllipse

    ''' <summary>
    ''' Drawing type Arc
    ''' </summary>
    enuGraphTypeArc

    ''' <summary>
    ''' Drawing type Parallel Lines
    ''' </summary>
    enuGraphTypeParallelLines

    ''' <summary>
    ''' Drawing type Arrow
    ''' </summary>
    enuGraphTypeArrow

    ''' <summary>
    ''' Drawing type Vertical Line
    ''' </summary>
    enuGraphTypeVLine

    ''' <summary>
    ''' Drawing type Target
    ''' </summary>
    enuGraphTypeTarget

    ''' <summary>
    ''' Drawing type Inside Range
    ''' </summary>
    enuGraphTypeInsideRange

    ''' <summary>
    ''' Drawing type Outside Range
    ''' </summary>
    enuGraphTypeOutsideRange


    ''' <summary>
    ''' Drawing type Sine Wave
    ''' </summary>
    enuGraphTypeSineWave

End Enum
