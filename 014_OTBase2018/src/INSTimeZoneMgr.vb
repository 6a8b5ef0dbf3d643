' Hands out INSTimeZone objects by enuNSTimeZone through the Default TimeZone property, so an
' indexer call on the manager returns a zone. It converts dates between zone ids, with separate
' helpers to and from UTC. SystemTimeZone is both readable and settable.
Imports System.Runtime.InteropServices

<Guid("F5E59EC2-89A1-4C2E-B8EC-9C7F11F9C9BD")> _
Public Interface INSTimeZoneMgr

    Property SystemTimeZone() As enuNSTimeZone
    Default ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone

    Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date

    Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String

End Interface
