Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' TimeZone is the Default property, so mgr(nTZId) means the same as mgr.TimeZone(nTZId). Removing
''' Default would break every caller that uses the short form. The Guid is the COM identity and must
''' stay unchanged.
''' </summary>
<Guid("EFD44F47-A33A-45E3-B0BE-F8123375D0BF")> _
Public Interface INSTimeZoneMgr
    
    ' TimeZoneMgr object
    '
    ' Description:
    ' Keeps track of all timezones object and hold a pointer of the
    ' user defined system timezone. From there, access to different
    ' timezone object, helper methods to convert date to another time zone.
    
    
    ' Gets or Sets the system time zone
    Property SystemTimeZone() As enuNSTimeZone
    
    ' Get a timezone object according to an id
    Default ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone
    
    ' Convert a date from a provided timezone to another, add dst info according to bUseDST
    Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, _
                             ByVal nTZTo As enuNSTimeZone, _
                             ByVal bUseDST As Boolean) As Date


    ' Convert a date from a provided non utc timezone to UTC (global mean time)

    Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date


    ' Convert a utc date to a non utc timezone
    Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date

    ' Retrieve the timezone name based on the timezone id
    Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String
    
End Interface
