' Indicator categories numbered 0 to 8, with enuIndicatorTypeUnknown as the zero default; values
' follow member order, so inserting one shifts every later value.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("075025C5-A86B-49A1-9605-D38BFC6F05CA")> Public Enum enuIndicatorType
    enuIndicatorTypeUnknown
    enuIndicatorTypePriceBased
    enuIndicatorTypePriceEnvelope
    enuIndicatorTypeZeroBased
    enuIndicatorTypeOscillator
    enuIndicatorTypeLevel
    enuIndicatorTypeAccumulation
    enuIndicatorTypeCustomFilter
    enuIndicatorTypeVolumeBased
End Enum
