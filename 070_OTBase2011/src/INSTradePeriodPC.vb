Imports System.Runtime.InteropServices

''' <summary>
''' This file has no Option Strict On, unlike most files here, so implicit narrowing conversions
''' compile in it.
''' </summary>
<Guid("AD5587C2-349E-48B4-AB99-7E33DB8C3CB9")> _
Public Interface INSTradePeriodPC

    ''' <summary>
    ''' SetDP takes the concrete COTDPBase class rather than an interface, so implementations depend
    ''' on that class.
    ''' </summary>
    Sub SetDP(ByVal oDP As COTDPBase)

    'Identifiers
    ReadOnly Property Country() As String
    ReadOnly Property Symbol() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short

    'Offset used when designing KC
    ReadOnly Property Offset() As Integer

    'From symbol
    ReadOnly Property TickSize() As Double

    'Overriding the globals (Future trading is against the futures except GC and SI)
    ReadOnly Property PriceModifier() As Double

    'Number of sessions
    ReadOnly Property NumSessions() As Short
    ReadOnly Property NumDailySessions() As Short

    ''' <summary>
    ''' Default property: tp(dWeekDate, nSession) returns SessionOpen. SessionClose takes the same
    ''' two arguments.
    ''' </summary>
    Default ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
    ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
    ReadOnly Property SessionNumber(ByVal dDate As Date) As Short
    ReadOnly Property AllSessions As Boolean

    'Useful for the three-day mode
    ReadOnly Property NumBarsPerYear() As Integer

    'Timezone
    ReadOnly Property TimeZone() As enuNSTimeZone

    'Key date Function - transform any date into a top Trade Date (TZ adjusting requires that
    'MakeTradeDate() be Function of the DP and of the time of day
    Function MakeTradeDate(ByVal dDate As Date) As Date

    'For TBO
    Function ConvertTBOToDate(ByVal lTBO As Integer) As Date
    ''' <summary>
    ''' These take no periodicity or compression, unlike the TBO converters on IOTDP, which take
    ''' both explicitly.
    ''' </summary>
    Function ConvertDateToTBO(ByVal dDate As Date) As Integer

    'Alternative to add integer to a date
    Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date

    'Move to prev/next trade date
    Function PrevTradeDate(ByVal dDate As Date) As Date
    Function NextTradeDate(ByVal dDate As Date) As Date
    ''' <summary>
    ''' Takes two dates and returns a bar count. DateBarsAfter goes the other way, from a date and a
    ''' count to a date.
    ''' </summary>
    Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer

    'Validate user date
    Function ValidateDate(ByVal dDate As Date, ByVal nRec As Int32, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean

    'Calculators
    Function InSession(ByVal dDate As Date) As Boolean
    Function MakeOpenDate(ByVal dDate As Date) As Date
    Function MakeCloseDate(ByVal dDate As Date) As Date

    'Timezone adjuster
    Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
    ''' <summary>
    ''' The local-to-exchange and exchange-to-local adjusters share the bUseDST flag. Pass the same
    ''' value both ways when a round trip is expected.
    ''' </summary>
    Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
    Function IsDuringDST(ByVal dDate As Date) As Boolean

    'Intraday timeframes specific features
    'Returns true if adjusted and adjusted date, false if kept identical and in input: UT date
    Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean

    'Specific functions for futures
    Function IsValidDate(ByVal dDate As Date) As Boolean
    Function IsHoliday(ByVal dDate As Date) As Boolean

    'Used when loading a chart to optimize scrolling methods
    Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date)

    'Utility to adjust up or down for DST
    Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date

End Interface
