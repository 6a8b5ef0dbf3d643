' Declares a trading calendar for one symbol and timeframe. SetDP attaches a COTDPBase, and
' properties describe sessions, tick size and bar counts. The functions move between dates and TBO
' values, build session and bar times, and test dates against sessions and holidays.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
<Guid("C31573F0-262A-4B61-9E32-CF4784F095F4")> _
Public Interface INSTradePeriodPC

    '**************************************************************************************************
    '* Initialization
    '**************************************************************************************************
    Sub SetDP(ByVal oDP As COTDPBase)

    '**************************************************************************************************
    '* Properties
    '**************************************************************************************************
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
    ''' Default property, so tp(dWeekDate, nSession) returns SessionOpen. SessionClose takes the
    ''' same two arguments.
    ''' </summary>
    Default ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
    ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
    ReadOnly Property SessionNumber(ByVal dDate As Date) As Short
    ReadOnly Property AllSessions() As Boolean
    ReadOnly Property NumBarsPerYear() As Integer
    ReadOnly Property TimeZone() As enuNSTimeZone

    '**************************************************************************************************
    '* Date Functions
    '**************************************************************************************************
    'Create trade date
    Function MakeTradeDate(ByVal dDate As Date) As Date
    ''' <summary>
    ''' Together with ConvertDateToTBO, this forms a mirrored pair. The IOTDP versions also take a
    ''' periodicity and compression, while these take only the value.
    ''' </summary>
    Function ConvertTBOToDate(ByVal lTBO As Integer) As Date
    Function ConvertDateToTBO(ByVal dDate As Date) As Integer
    Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date
    Function PrevTradeDate(ByVal dDate As Date) As Date
    Function NextTradeDate(ByVal dDate As Date) As Date
    Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
    ''' <summary>
    ''' Returns a Boolean and hands back the date and TBO through ByRef dValidDate and lTBO, with
    ''' nRec as an extra input.
    ''' </summary>
    Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean
    Function InSession(ByVal dDate As Date) As Boolean
    ReadOnly Property HasOvernightSessions() As Boolean

    'Create market date/time
    Function MakeOpenDate(ByVal dDate As Date) As Date
    Function MakeCloseDate(ByVal dDate As Date) As Date
    Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
    Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
    Function IsDuringDST(ByVal dDate As Date) As Boolean

    'Create bar date/time
    Function MakeBarOpenDate(ByVal dDate As Date) As Date
    Function MakeBarCloseDate(ByVal dDate As Date) As Date

    ''' <summary>
    ''' Returns a Boolean and puts its result in ByRef dAdjustDate.
    ''' </summary>
    Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean

    'Validate whether a date is a trading date or not
    Function IsValidDate(ByVal dDate As Date) As Boolean
    Function IsHoliday(ByVal dDate As Date) As Boolean
    ''' <summary>
    ''' Both bounds come back through ByRef parameters; the Sub itself returns nothing.
    ''' </summary>
    Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date)

    'Adjust daily data date to sp500 date
    Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date

    ''' <summary>
    ''' Fills two parallel ByRef Date arrays, start and end, which the implementation may resize,
    ''' and also returns an Integer.
    ''' </summary>
    Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer

End Interface
