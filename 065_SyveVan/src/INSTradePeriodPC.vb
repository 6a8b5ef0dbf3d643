' Declares the COM-visible trading calendar for one symbol and timeframe. It reports sessions,
' tick size and bars per year, and it maps between dates and TBO values. SetDP takes a COTDPBase
' data object. The date helpers snap a date to trade, open, close or bar boundaries, step by trade
' dates or bars, and convert between local and exchange time.
Imports System.Runtime.InteropServices

<Guid("59BD019E-BB41-4071-BE13-FC4B2490D6B0")> Public Interface INSTradePeriodPC

    Sub SetDP(ByVal oDP As COTDPBase)
    ReadOnly Property Country() As String
    ReadOnly Property Symbol() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property BasePeriodicity() As enuPeriodicity
    ReadOnly Property BaseCompression() As Short
    ReadOnly Property Offset() As Integer
    ReadOnly Property TickSize() As Double
    ReadOnly Property PriceModifier() As Double
    ReadOnly Property NumSessions() As Short
    ReadOnly Property NumDailySessions() As Short
    ''' <summary>
    ''' SessionOpen and SessionClose are parameterised properties that take a week date and a Short
    ''' session number.
    ''' </summary>
    ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
    ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
    ReadOnly Property SessionNumber(ByVal dDate As Date) As Short
    ReadOnly Property AllSessions() As Boolean
    ReadOnly Property NumBarsPerYear() As Integer
    ReadOnly Property TimeZone() As enuNSTimeZone

    Function MakeTradeDate(ByVal dDate As Date) As Date
    Function ConvertTBOToDate(ByVal lTBO As Integer) As Date
    Function ConvertDateToTBO(ByVal dDate As Date) As Integer
    Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date
    Function PrevTradeDate(ByVal dDate As Date) As Date
    Function NextTradeDate(ByVal dDate As Date) As Date
    Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
    ''' <summary>
    ''' Returns a Boolean and also writes a date and a TBO into the two ByRef arguments; interpret
    ''' dValidDate and lTBO according to that result.
    ''' </summary>
    Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean
    Function InSession(ByVal dDate As Date) As Boolean
    Function MakeOpenDate(ByVal dDate As Date) As Date
    Function MakeCloseDate(ByVal dDate As Date) As Date
    Function MakeBarOpenDate(ByVal dDate As Date) As Date
    Function MakeBarCloseDate(ByVal dDate As Date) As Date

    Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
    Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
    Function IsDuringDST(ByVal dDate As Date) As Boolean

    ''' <summary>
    ''' The adjusted date comes back through the ByRef dAdjustDate, and the Boolean result travels
    ''' alongside it.
    ''' </summary>
    Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean
    Function IsValidDate(ByVal dDate As Date) As Boolean
    Function IsHoliday(ByVal dDate As Date) As Boolean

    ''' <summary>
    ''' Both bounds come back through ByRef arguments rather than a return value.
    ''' </summary>
    Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date)

    Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date

End Interface
