' Groups trading systems into five classes, numbered 0 to 4, for COM callers.
Imports System.Runtime.InteropServices

<Guid("BB65EE3F-FCF9-40EA-8179-5F356D51816C")> Public Enum enuSystemClass
    enuSystemClassOscillator = 0
    enuSystemClassMovingAverage = 1
    enuSystemClassTrend = 2
    enuSystemClassPattern = 3
    enuSystemClassDivergence = 4
End Enum
