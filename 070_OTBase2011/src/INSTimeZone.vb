' Declares one time zone: its enumerated Id, bias values, a per-date daylight-range test, and
' conversion of a Date to or from another INSTimeZone with an optional DST adjustment.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("09D2BAE7-C058-4318-BCBC-039770F244FE")> _
Public Interface INSTimeZone
    ReadOnly Property Id() As enuNSTimeZone
    Function DateInDaylightRange(ByVal dDate As Date) As Boolean

    ReadOnly Property Bias() As Double
    ReadOnly Property StandardBias() As Double
    ReadOnly Property DaylightBias() As Double
    ReadOnly Property DiffGMT() As Double

    Function ConvertDateFrom(ByVal dDate As Date, ByVal oTimeZoneFrom As INSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateTo(ByVal dDate As Date, ByVal oTimeZoneTo As INSTimeZone, ByVal bUseDST As Boolean) As Date
End Interface
