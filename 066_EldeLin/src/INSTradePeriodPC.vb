'***************************************************************************************************************************
'*  INSTradePeriod.vbc- Interface for the trading periods.  TradePeriodPC holds timeframe
'*                      specific periodicity stuff
'***************************************************************************************************************************
Option Strict On
<Runtime.InteropServices.Guid("ED4340ED-398E-40C8-ADC7-D3C3DD370841")> Public Interface INSTradePeriodPC

  ''' <summary>
  ''' SetDP takes the concrete COTDPBase class rather than an interface, so an implementer is tied
  ''' to that class.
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
  ''' This is the Default property, so oPC(dWeekDate, nSession) reads SessionOpen. SessionClose
  ''' takes the same two arguments.
  ''' </summary>
  Default ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
  ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
  ReadOnly Property SessionNumber(ByVal dDate As Date) As Short
  ReadOnly Property AllSessions() As Boolean
  ReadOnly Property NumBarsPerYear() As Integer
  ReadOnly Property TimeZone() As enuNSTimeZone
  Function MakeTradeDate(ByVal dDate As Date) As Date
  ''' <summary>
  ''' ConvertTBOToDate and ConvertDateToTBO map in opposite directions between an Integer TBO and a
  ''' Date.
  ''' </summary>
  Function ConvertTBOToDate(ByVal lTBO As Integer) As Date
  Function ConvertDateToTBO(ByVal dDate As Date) As Integer
  Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date
  Function PrevTradeDate(ByVal dDate As Date) As Date
  Function NextTradeDate(ByVal dDate As Date) As Date
  Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
  ''' <summary>
  ''' This returns a Boolean and passes back both the validated date and its TBO through ByRef
  ''' arguments, so one call yields both values.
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
  ''' The adjusted date comes back through ByRef dAdjustDate beside the Boolean result, and
  ''' bLocalTime is passed in alongside the date.
  ''' </summary>
  Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean
  Function IsValidDate(ByVal dDate As Date) As Boolean
  Function IsHoliday(ByVal dDate As Date) As Boolean
  ''' <summary>
  ''' This is declared as a Sub, so both bounds reach the caller only through the ByRef arguments.
  ''' </summary>
  Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date)
  Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date
  ReadOnly Property HasOvernightSessions() As Boolean
  ''' <summary>
  ''' The start and end arrays are ByRef, so the call may resize or replace the caller's arrays, and
  ''' it also returns an Integer.
  ''' </summary>
  Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer

End Interface
