' Declares the COM-visible registry of time zones keyed by enuNSTimeZone. TimeZone looks up an
' INSTimeZone by id, and ConvertDate and the UTC variants convert dates between ids, with a
' caller-chosen bUseDST flag.
Imports System.Runtime.InteropServices

'~~> GUID for interface INSTimeZoneMgr
<Guid("E9B274C9-67ED-49D9-B564-DC0C8D6D1E48")> Public Interface INSTimeZoneMgr

    ''' <summary>
    ''' Read-write, unlike the lookups, so callers can change which zone is treated as the system
    ''' zone.
    ''' </summary>
    Property SystemTimeZone() As enuNSTimeZone
    ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone

    Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String

End Interface
