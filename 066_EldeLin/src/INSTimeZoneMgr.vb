' Looks up INSTimeZone objects by enuNSTimeZone id and converts dates between zones or to and from
' UTC. The Default property lets callers write oMgr(nId) in place of oMgr.TimeZone(nId).
Option Strict On
<Runtime.InteropServices.Guid("8DFF7893-F1AE-4A89-9E26-14F4C6C9FF4A")> Public Interface INSTimeZoneMgr

  Property SystemTimeZone() As enuNSTimeZone
  Default ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone
  Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
  Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
  Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
  Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String

End Interface
