' Describes the trading calendar of one symbol at one periodicity and compression: its sessions,
' holidays, time zone, daylight saving, and conversion between dates and TBO numbers. INSTimeZone
' and INSTimeZoneMgr supply per-zone offsets and conversions, and the manager is indexed by
' enuNSTimeZone through its default property. Date-producing members take their date ByVal and
' return a new Date. The exceptions are ValidateDate, AdjustDailyDate and GetDateBounds, which
' write results through ByRef parameters; the first two also return a Boolean.
Imports System.Runtime.InteropServices

<Guid("34C1C8F0-6C4E-44CE-AA5E-7427C947F4BB")> Public Interface INSTradePeriodPC

    ''' <summary>
    ''' Takes the concrete COTDPBase class rather than an interface.
    ''' </summary>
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
    ''' Marked Default, so oTP(d, n) means SessionOpen(d, n). A session is addressed by a week date
    ''' and a session number, and SessionClose takes the same pair.
    ''' </summary>
    Default ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date

    ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date

    ReadOnly Property SessionNumber(ByVal dDate As Date) As Short

    ReadOnly Property AllSessions() As Boolean

    ReadOnly Property NumBarsPerYear() As Integer

    ReadOnly Property TimeZone() As enuNSTimeZone
    

    Function MakeTradeDate(ByVal dDate As Date) As Date

    ''' <summary>
    ''' This pair takes only the value, unlike IOTDP's versions, which also take periodicity and
    ''' compression.
    ''' </summary>
    Function ConvertTBOToDate(ByVal lTBO As Integer) As Date

    Function ConvertDateToTBO(ByVal dDate As Date) As Integer

    Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date

    Function PrevTradeDate(ByVal dDate As Date) As Date

    Function NextTradeDate(ByVal dDate As Date) As Date

    Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer

    ''' <summary>
    ''' Returns a Boolean and writes both the corrected date and its TBO through ByRef parameters.
    ''' nRec is an input alongside the date.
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

    Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean

    Function IsValidDate(ByVal dDate As Date) As Boolean
    Function IsHoliday(ByVal dDate As Date) As Boolean
    Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date)
    Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date

    ReadOnly Property HasOvernightSessions() As Boolean
    ''' <summary>
    ''' Fills two ByRef arrays of holiday starts and ends, so the implementation may ReDim the
    ''' caller's arrays. The Integer is returned separately from them.
    ''' </summary>
    Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer

End Interface

<Guid("6B60749A-71BC-413A-8E30-478D90BD1353")> Public Interface INSTimeZone

    ReadOnly Property Id() As enuNSTimeZone
    Function DateInDaylightRange(ByVal dDate As Date) As Boolean
    ReadOnly Property Bias() As Double
    ReadOnly Property StandardBias() As Double
    ReadOnly Property DaylightBias() As Double
    ReadOnly Property DiffGMT() As Double
    Function ConvertDateFrom(ByVal dDate As Date, ByVal oTimeZoneFrom As INSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateTo(ByVal dDate As Date, ByVal oTimeZoneTo As INSTimeZone, ByVal bUseDST As Boolean) As Date
End Interface

<Guid("BDF55537-0540-4003-BC3E-158EB1C9DB2E")> Public Interface INSTimeZoneMgr

    Property SystemTimeZone() As enuNSTimeZone
    ''' <summary>
    ''' Default property, so oMgr(id) returns the same INSTimeZone as oMgr.TimeZone(id).
    ''' </summary>
    Default ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone
    ''' <summary>
    ''' ConvertDate takes both zones directly, while ConvertDateToUTC and ConvertDateFromUTC fix one
    ''' side at UTC. All three take bUseDST.
    ''' </summary>
    Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String
End Interface
