Imports System.Runtime.InteropServices

<Guid("E209A555-8C0F-4AC4-A7F2-149C5909D52C")> _
Public Interface INSTradePeriodPC

    ' These characterize the trading period

    Sub SetDP(ByVal oDP As COTDPBase)
    ''' <summary>
    ''' These values are read-only, and SetDP is the only setter this interface offers.
    ''' </summary>
    ReadOnly Property Country() As String
    ReadOnly Property Symbol() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property BasePeriodicity() As enuPeriodicity
    ReadOnly Property BaseCompression() As Short
    ReadOnly Property Offset() As Integer

    ReadOnly Property TickSize() As Double     ' Symbol Specific
    ReadOnly Property PriceModifier() As Double     ' Symbol Specific
    ReadOnly Property NumSessions() As Short    ' Exchange Specific
    ReadOnly Property NumDailySessions() As Short    ' Exchange Specific
    ''' <summary>
    ''' As the Default property, period(dWeekDate, nSession) returns a session's open time. nSession
    ''' is a Short, like NumSessions.
    ''' </summary>
    Default ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date    ' Exchange Specific
    ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date    ' Exchange Specific
    ''' <summary>
    ''' Maps a date back to the kind of Short session index that SessionOpen and SessionClose
    ''' accept.
    ''' </summary>
    ReadOnly Property SessionNumber(ByVal dDate As Date) As Short

    ReadOnly Property AllSessions() As Boolean    ' Exchange Specific
    ReadOnly Property NumBarsPerYear() As Integer   ' Symbol type Specific ( for MultiPeriod differs from exchange Number of bars per year )

    ' Operations
    ' Date and TBO conversion / validation
    ReadOnly Property TimeZone() As enuNSTimeZone
    Function MakeTradeDate(ByVal dDate As Date) As Date
    ''' <summary>
    ''' TBO values are 32-bit Integers, converted to and from Date by this pair.
    ''' </summary>
    Function ConvertTBOToDate(ByVal lTBO As Integer) As Date
    Function ConvertDateToTBO(ByVal dDate As Date) As Integer

    ' Next/Prev and Length methods
    ' NextTradeDate returns the 1st bar at BaseBarPeriodicity after lNumBars from dDate
    Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date
    Function PrevTradeDate(ByVal dDate As Date) As Date
    Function NextTradeDate(ByVal dDate As Date) As Date
    Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
    ''' <summary>
    ''' Besides the Boolean result, it returns the validated date and its TBO through the ByRef
    ''' arguments.
    ''' </summary>
    Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean

    ' Checks to see if date is a non trading day based on non standard open and close times.
    Function InSession(ByVal dDate As Date) As Boolean
    ' Make dates Open and Close without affecting TradeBar Orientation, 
    Function MakeOpenDate(ByVal dDate As Date) As Date
    Function MakeCloseDate(ByVal dDate As Date) As Date
    ' Make dates bar opens or bar closes irrespective of the TradeBarOrientation or periodicity
    Function MakeBarOpenDate(ByVal dDate As Date) As Date
    Function MakeBarCloseDate(ByVal dDate As Date) As Date

    ' This function does a conversion assuming that dDate was in the Local Time zone of DP
    Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
    Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
    Function IsDuringDST(ByVal dDate As Date) As Boolean

    ' use this method to determine if a iBarOffset should be applied, or the close should be used
    ' both options can be done using the date being passed back from this method.
    Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean

    Function IsValidDate(ByVal dDate As Date) As Boolean
    Function IsHoliday(ByVal dDate As Date) As Boolean

    ''' <summary>
    ''' Both bounds come back through ByRef arguments, not as a return value.
    ''' </summary>
    Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date)

    ' Methods dependent on TimeZoneBias and daylight savings time
    Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date

    ReadOnly Property HasOvernightSessions() As Boolean

    ' which ever is more efficient, this only needs to be called once to cache the Exchange info.
    Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer

End Interface
