''' <summary>
''' Types of graphic object on a chart, numbered 0 through 35 with no gaps; 0 is the catch-all other
''' type.
''' </summary>
<System.Runtime.InteropServices.Guid("DDE04964-3859-49CD-A543-C1B6F378EC65")> _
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
    ''' <summary>
    ''' Pitchfork is 19 and RegressionChannel 20 here, the reverse of enuDrawCommand, so a value
    ''' cannot simply be cast between the two enums.
    ''' </summary>
    enuGraphTypePitchfork = 19
    enuGraphTypeRegressionChannel = 20
    enuGraphTypeFibonacciArc = 21
    enuGraphTypeGannFan = 22
    enuGraphTypeTironeLevels = 23
    enuGraphTypeCycleLines = 24
    enuGraphTypeFibonacciExt = 25
    ''' <summary>
    ''' Rectangle 26, Ellipse 27 and Arc 28 here, while enuDrawCommand has Arc 26, Ellipse 27 and
    ''' Rectangle 28.
    ''' </summary>
    enuGraphTypeRectangle = 26
    enuGraphTypeEllipse = 27
    enuGraphTypeArc = 28
    enuGraphTypeParallelLines = 29
    ''' <summary>
    ''' Arrow 30 and VLine 31 are also swapped relative to enuDrawCommand.
    ''' </summary>
    enuGraphTypeArrow = 30
    enuGraphTypeVLine = 31
    enuGraphTypeTarget = 32
    enuGraphTypeInsideRange = 33
    enuGraphTypeOutsideRange = 34
    enuGraphTypeSineWave = 35
End Enum
