' Declares a manager that returns INSTimeZone objects by enuNSTimeZone through its default indexer
' and holds a settable system zone. It converts dates between two zones or to and from UTC, each
' with a DST flag.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("875C43D8-DD6A-4355-B540-788BEF29D6B7")> _
Public Interface INSTimeZoneMgr
    Property SystemTimeZone() As enuNSTimeZone
    Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date

    Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String

    Default ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone
End Interface
