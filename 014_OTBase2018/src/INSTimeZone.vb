' Represents one time zone identified by Id, with its bias values and a daylight-range test for a
' date. ConvertDateFrom and ConvertDateTo convert a date between this zone and another
' INSTimeZone, each taking a bUseDST flag.
Imports System.Runtime.InteropServices

<Guid("C8F423C0-89E2-474A-8513-5393C9D7DAB0")> _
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
