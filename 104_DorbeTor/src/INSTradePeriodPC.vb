' Describes the trading calendar for one symbol and bar size. It covers sessions for a given week
' date, bar counts, holidays, the exchange time zone and conversions between dates and integer TBO
' values. SetDP attaches a COTDPBase data object, and the remaining members are queries and date
' transforms on the calendar. Conversions between local and exchange time take a bUseDST flag.
' ValidateDate, AdjustDailyDate and GetDateBounds return results through ByRef parameters.
Option Strict Off
Option Explicit On

#Region "Trade Period"


''' <summary>
''' Summary of INSTradePeriodPC.
''' </summary>
<Runtime.InteropServices.Guid("A641B851-5EBE-437F-8C45-5775D9167FCD")> _
Public Interface INSTradePeriodPC

	' Initialization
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
	''' SessionOpen is the default property, so an instance can be indexed as obj(dWeekDate,
	''' nSession); SessionClose takes the same pair of keys.
	''' </summary>
	Default ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
	ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
	ReadOnly Property SessionNumber(ByVal dDate As Date) As Short
	ReadOnly Property AllSessions() As Boolean
	ReadOnly Property NumBarsPerYear() As Integer

	' Time Zone and Zonal Pricing
	' DateTime is local time.
	ReadOnly Property TimeZone() As enuNSTimeZone
	Function MakeTradeDate(ByVal dDate As Date) As Date
	Function ConvertTBOToDate(ByVal lTBO As Integer) As Date
	Function ConvertDateToTBO(ByVal dDate As Date) As Integer
	Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date
	Function PrevTradeDate(ByVal dDate As Date) As Date
	Function NextTradeDate(ByVal dDate As Date) As Date
	Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
	''' <summary>
	''' ValidateDate returns a Boolean and also writes a date and a TBO back through its two ByRef
	''' parameters.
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
       ''' GetHolidays takes two ByRef Date arrays, so the implementation can replace the caller's
       ''' arrays, and it returns an Integer alongside them.
       ''' </summary>
       Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer

End Interface

#End Region
