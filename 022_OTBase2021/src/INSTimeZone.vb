' Declares two interfaces. A time zone is identified by an enuNSTimeZone, exposes its bias values
' as Double, and converts dates to or from another INSTimeZone. A manager looks zones up by id and
' converts dates between ids or to and from UTC. Every conversion takes a bUseDST flag.
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
<Guid("BAD6F0AA-86AC-46E3-8F4F-61ED737305CB")> _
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

<Guid("C47D80C4-03BE-474B-B8CC-F578B3CA21FD")> _
Public Interface INSTimeZoneMgr

    Property SystemTimeZone() As enuNSTimeZone
    ''' <summary>
    ''' Default property, so mgr(id) returns the INSTimeZone for that id.
    ''' </summary>
    Default ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone
    Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String

End Interface
