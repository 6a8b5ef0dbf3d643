' Trailing-update results with success at 0, and trend-line kinds.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("0E46B2F8-8E83-4b6f-9714-B42910B478AE")> _
Public Enum enuTrailUpdate
    ''' <summary>
    ''' Value 0, so a default enuTrailUpdate reads as success.
    ''' </summary>
    enuTrailUpdateSuccess
    enuTrailUpdateNoChange
    enuTrailUpdateFailure
End Enum

<Guid("F22883E9-678B-4A9F-98CD-CDD9257B04AC")> _
Public Enum enuTrendLineType
    ''' <summary>
    ''' NotSet is 0; every other kind is explicit, from 100 to 109.
    ''' </summary>
    enuTrendLineTypeNotSet = 0
    enuTrendLineTypeSupResMajor = 100
    enuTrendLineTypeSupResMinor = 101
    enuTrendLineTypeSlope = 102
    enuTrendLineTypeGannFan = 103
    enuTrendLineTypePitchfork = 104
    enuTrendLineTypeFibonacciArc = 105
    enuTrendLineTypeGannLine = 106
    enuTrendLineTypeFibonacciLine = 107
    enuTrendLineTypeStop = 108
    enuTrendLineTypeManual = 109
End Enum
