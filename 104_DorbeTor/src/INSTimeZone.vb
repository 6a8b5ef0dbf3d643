' Declares a time-zone manager and the per-zone objects it returns by enuNSTimeZone id. The
' manager holds the system zone and converts dates between two zones, to UTC and from UTC, and
' each conversion takes a bUseDST flag. The per-zone object exposes its biases, a daylight-range
' test and its own pair of conversions against another INSTimeZone.
Option Strict Off
Option Explicit On 

#Region "Time Zone Manager."

''' <summary>
''' Summary of INSTimeZoneManager.
''' </summary>
<Runtime.InteropServices.Guid("CCA959E0-00CD-43F8-B821-B59E2200F8DB")> _
Public Interface INSTimeZoneMgr

    ' All data will be stored in UTC time.
    Property SystemTimeZone() As enuNSTimeZone
    ''' <summary>
    ''' This is a Default property, so a manager instance can be indexed directly by zone id.
    ''' </summary>
    Default ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone
    Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String

End Interface

#End Region


#Region "Time Zone"

<Runtime.InteropServices.Guid("8B488F8A-B59A-4B2F-AB41-7A189AE76864")> _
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

#End Region
