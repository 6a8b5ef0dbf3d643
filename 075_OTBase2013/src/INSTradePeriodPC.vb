Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices ' for COM Visibility attributes

''' <summary>
''' The Guid fixes this interface's COM identity. Keep it and the member order for COM clients
''' already built.
''' </summary>
<Guid("3001F19D-8FB2-49D1-A5CD-89EDDEC761A6")> _
Public Interface INSTradePeriodPC

    ' NSTradePeriodPC object
    '
    ' Description:
    ' The NSTradePeriodPC class has two roles:
    '   1 - Create, store and manage common time periods used in all trading periods.
    '       To save memory, numerous object that provide the same information shares
    '       a single common part: a list of recomputed time periods. They differ in
    '       the information on how to apply these time periods to create a trading period.
    '   2 - Readily provide time related information for daily, weekly, monthly, intra-day
    '       and point & figure of a symbol. The information relates to time zone, session and
    '       date. To provide a timezone agnostic basis for intra-day data, the time periods are
    '       expressed in the local time of the symbol's main exchange. This generates an important
    '       complexity that this object will struggle to provide both a symbol timezone agnostic
    '       interface and transparently decode the actual time of the symbol's main exchange to
    '       provide information in the symbol's main exchange timezone.
    '       For the above reason, this TradePeriodPC object only provides
    '       information in the symbol's main exchange timezone
    '
    ' Release History:
    ' Arizona 2.00  Release
    ' Hurricane13.00 - totally re-written     - 09/04/2003

    ' Description: Sets and links the symbol with the object
    ' Parameters:  oDP - the symbol
    ' Returns: void
    Overloads Sub SetDP(ByVal oDP As COTDPBase)

    ' Description: Allows access to the DP's property
    ReadOnly Property Country() As String
    ReadOnly Property Symbol() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property BasePeriodicity() As enuPeriodicity
    ReadOnly Property BaseCompression() As Short
    ReadOnly Property Offset() As Integer
    ReadOnly Property TickSize() As Double       ' WARNING: THIS PROPERTY IS POTENTIALLY OF NO
    '          INTEREST AS IT RETURNS THE DP'S TICKSIZE.
    ReadOnly Property PriceModifier() As Double
    ReadOnly Property NumSessions() As Short
    ReadOnly Property NumDailySessions() As Short
    ' Time axis manipulation
    '
    ' Time axis manipulation is based on Time Bar Offset (TBO). TBOs are
    ' created, based on a date, by assigning numbers relative to the first
    ' day of the week that is included in the trading calendar. For example,
    ' for a week with Monday (0), Tuesday(1), Wednesday (2) ... the TBO for
    ' these days will be 0, 1, 2, ... Then, for the second week, the TBO
    ' starts at 0 as well. However, as the session might have a gap between
    ' the end of a week and the beginning of the next, a cumulative offset has
    ' to be subtracted from the TBO of each week to obtain the TBO
    '
    ' All time axis manipulation are done through NSDP objects. They are arrays of TBO
    ' To minimize the number of manipulation done on this array, when new element are
    ' added, Initial size is asked. This parameter is an empirically-based optimization
    ' mechanism that pre-dimension the size of the array to be a bit larger than the
    ' expected size to limit the number of ReDimpreserve performed during the NSDP
    ' filling process. Applications should seriously consider redefining the initial
    ' size available to provide a more appropriate value.

    Default ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
    ''' <summary>
    ''' Takes the same (dWeekDate, nSession) pair as the default SessionOpen property. Written
    ''' without a member name, oTP(d, n) reads the opening time, never the closing one.
    ''' </summary>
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
    ''' The checked date and its TBO come back through dValidDate and lTBO. Read them together with
    ''' the Boolean result.
    ''' </summary>
    Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, _
       ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean

    Function InSession(ByVal dDate As Date) As Boolean
    Function MakeOpenDate(ByVal dDate As Date) As Date
    Function MakeCloseDate(ByVal dDate As Date) As Date
    Function MakeBarOpenDate(ByVal dDate As Date) As Date
    Function MakeBarCloseDate(ByVal dDate As Date) As Date
    ''' <summary>
    ''' Per the notes above, this object gives its information in the exchange's time zone. A date
    ''' held in local time has to go through this conversion before it is compared with those
    ''' results.
    ''' </summary>
    Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date

    Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date

    Function IsDuringDST(ByVal dDate As Date) As Boolean
    Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, _
                            ByRef dAdjustDate As Date) As Boolean
    Function IsValidDate(ByVal dDate As Date) As Boolean
    Function IsHoliday(ByVal dDate As Date) As Boolean
    ''' <summary>
    ''' Both bounds come back through the ByRef arguments; the Sub returns nothing.
    ''' </summary>
    Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date)
    Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date

End Interface
