' Declares the COM-visible contract for one time zone: bias values, a test of whether a date falls
' in the daylight range, and conversion of dates from or to another INSTimeZone, with the caller
' choosing bUseDST on each conversion.
Imports System.Runtime.InteropServices

'~~> GUID for interface INSTimeZone
<Guid("89f38524-b5ff-4069-8756-e88200a25c40")> Public Interface INSTimeZone

    ReadOnly Property Id() As enuNSTimeZone
    Function DateInDaylightRange(ByVal dDate As Date) As Boolean
    ReadOnly Property Bias() As Double
    ReadOnly Property StandardBias() As Double
    ReadOnly Property DaylightBias() As Double
    ReadOnly Property DiffGMT() As Double

    Function ConvertDateFrom(ByVal dDate As Date, ByVal oTimeZoneFrom As INSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateTo(ByVal dDate As Date, ByVal oTimeZoneTo As INSTimeZone, ByVal bUseDST As Boolean) As Date
End Interface
