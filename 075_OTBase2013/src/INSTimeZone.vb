Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid is this interface's COM identity. Every conversion takes the date ByVal and returns the
''' result, so the caller's variable is never changed by these calls.
''' </summary>
<Guid("BA475843-C482-4AE7-AFF2-C02DD1E2048B")> _
Public Interface INSTimeZone

    ' INSTimeZone object
    '
    ' Description:
    ' Represent a time zone according the the geopolic location
    ' The goal of having a time zone object is to being able to express time
    ' with time bars precision according to the configured geopolitic location
    ' Time is kept internally with the date, 3 decimal digits for speed and a
    ' time zone id which specify the time zone to be used to user it.
    ' Note: To save time, day light savings time (dst) is not computed in realtime
    ' instead a list of data starting point where the biases are changing is
    ' provided.
    
    
    ' The time zone name, ie NorthAmericaEast
    ReadOnly Property Id() As enuNSTimeZone
        
    ' Determine if the given date is in the dst range
    Function DateInDaylightRange(ByVal dDate As Date) As Boolean
    
    ' Get the biases to adjust date for the given time zone
    ReadOnly Property Bias() As Double
    ReadOnly Property StandardBias() As Double
    ReadOnly Property DaylightBias() As Double
    
    ' Compute the diff with global mean time
    ReadOnly Property DiffGMT() As Double
    
    ' Convert a date specified in this time zone to a date in oTimeZone
    Function ConvertDateFrom(ByVal dDate As Date, ByVal oTimeZoneFrom As INSTimeZone, _
                             ByVal bUseDST As Boolean) As Date

    ' convert a date specified in this time zone to the date in oTimeZone
    Function ConvertDateTo(ByVal dDate As Date, ByVal oTimeZoneTo As INSTimeZone, _
                             ByVal bUseDST As Boolean) As Date

End Interface
