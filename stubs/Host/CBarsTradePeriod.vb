''' <summary>
''' The trade calendar of the host's daily bars: each bar date is a trade day and its bar offset
''' (TBO) is its record number; after the last bar every weekday is a trade day. A daily bar has no
''' session times, so a bar opens and closes on its date. Sessions, time zones and holidays are not
''' supplied.
''' </summary>
Public Class CBarsTradePeriod
    Implements INSTradePeriodPC

    Private ReadOnly moDP As CBarsDP

    Public Sub New(ByVal oDP As CBarsDP)
        moDP = oDP
    End Sub

    ''' <summary>
    ''' The bar holding dDate: the last bar on or before it; -1 before the first bar.
    ''' </summary>
    Public Function ConvertDateToTBO(ByVal dDate As Date) As Integer Implements INSTradePeriodPC.ConvertDateToTBO
        Dim nLast As Integer = moDP.NumRec - 1
        If dDate.Date <= moDP.Date(nLast) Then Return moDP.FindRecordByDate(dDate.Date)
        Dim nTBO As Integer = nLast
        Dim dDay As Date = moDP.Date(nLast)
        Do
            dDay = NextWeekday(dDay)
            If dDay > dDate.Date Then Return nTBO
            nTBO += 1
        Loop
    End Function

    ''' <summary>
    ''' The date of bar lTBO; Nothing before the first bar.
    ''' </summary>
    Public Function ConvertTBOToDate(ByVal lTBO As Integer) As Date Implements INSTradePeriodPC.ConvertTBOToDate
        If lTBO < 0 Then Return Nothing
        If lTBO < moDP.NumRec Then Return moDP.Date(lTBO)
        Dim dDay As Date = moDP.Date(moDP.NumRec - 1)
        For nBar As Integer = moDP.NumRec To lTBO
            dDay = NextWeekday(dDay)
        Next
        Return dDay
    End Function

    Private Shared Function NextWeekday(ByVal dDay As Date) As Date
        Do
            dDay = dDay.AddDays(1)
        Loop While dDay.DayOfWeek = DayOfWeek.Saturday OrElse dDay.DayOfWeek = DayOfWeek.Sunday
        Return dDay
    End Function

    Public Function MakeTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeTradeDate
        Return ConvertTBOToDate(ConvertDateToTBO(dDate))
    End Function
    Public Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date Implements INSTradePeriodPC.DateBarsAfter
        Dim lTBO As Integer = ConvertDateToTBO(dDate)
        If lTBO < 0 Then Return Nothing
        Return ConvertTBOToDate(lTBO + lNumBars)
    End Function
    Public Function PrevTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.PrevTradeDate
        Return DateBarsAfter(dDate, -1)
    End Function
    Public Function NextTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.NextTradeDate
        Return DateBarsAfter(dDate, 1)
    End Function
    Public Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer Implements INSTradePeriodPC.NumTradeBarsBetween
        Return ConvertDateToTBO(dDate2) - ConvertDateToTBO(dDate1)
    End Function
    Public Function MakeOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeOpenDate
        Return MakeTradeDate(dDate)
    End Function
    Public Function MakeCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeCloseDate
        Return MakeTradeDate(dDate)
    End Function
    Public Function MakeBarOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarOpenDate
        Return MakeTradeDate(dDate)
    End Function
    Public Function MakeBarCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarCloseDate
        Return MakeTradeDate(dDate)
    End Function
    Public Function IsValidDate(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsValidDate
        Return ConvertDateToTBO(dDate) >= 0 AndAlso MakeTradeDate(dDate) = dDate.Date
    End Function
    Public Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date) Implements INSTradePeriodPC.GetDateBounds
        pdMinDate = moDP.Date(0)
        pdMaxDate = moDP.Date(moDP.NumRec - 1)
    End Sub

    Public ReadOnly Property Country() As String Implements INSTradePeriodPC.Country
        Get
            Return moDP.Country
        End Get
    End Property
    Public ReadOnly Property Symbol() As String Implements INSTradePeriodPC.Symbol
        Get
            Return moDP.Symbol
        End Get
    End Property
    Public ReadOnly Property Exchange() As String Implements INSTradePeriodPC.Exchange
        Get
            Return moDP.Exchange
        End Get
    End Property
    Public ReadOnly Property Periodicity() As enuPeriodicity Implements INSTradePeriodPC.Periodicity
        Get
            Return moDP.Periodicity
        End Get
    End Property
    Public ReadOnly Property Compression() As Short Implements INSTradePeriodPC.Compression
        Get
            Return moDP.Compression
        End Get
    End Property
    Public ReadOnly Property BasePeriodicity() As enuPeriodicity Implements INSTradePeriodPC.BasePeriodicity
        Get
            Return moDP.Periodicity
        End Get
    End Property
    Public ReadOnly Property BaseCompression() As Short Implements INSTradePeriodPC.BaseCompression
        Get
            Return moDP.Compression
        End Get
    End Property
    Public ReadOnly Property Offset() As Integer Implements INSTradePeriodPC.Offset
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property TickSize() As Double Implements INSTradePeriodPC.TickSize
        Get
            Return moDP.TickSize
        End Get
    End Property

#Region "Not supplied: sessions, time zones, holidays"
    Private Const NO_SESSIONS As String = "the host stand-in's daily bars carry no sessions, time zones or holidays"

    Public Sub SetDP(ByVal oDP As COTDPBase) Implements INSTradePeriodPC.SetDP
        Throw New NotSupportedException(NO_SESSIONS)
    End Sub
    Public ReadOnly Property PriceModifier() As Double Implements INSTradePeriodPC.PriceModifier
        Get
            Throw New NotSupportedException(NO_SESSIONS)
        End Get
    End Property
    Public ReadOnly Property NumSessions() As Short Implements INSTradePeriodPC.NumSessions
        Get
            Throw New NotSupportedException(NO_SESSIONS)
        End Get
    End Property
    Public ReadOnly Property NumDailySessions() As Short Implements INSTradePeriodPC.NumDailySessions
        Get
            Throw New NotSupportedException(NO_SESSIONS)
        End Get
    End Property
    Default Public ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionOpen
        Get
            Throw New NotSupportedException(NO_SESSIONS)
        End Get
    End Property
    Public ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionClose
        Get
            Throw New NotSupportedException(NO_SESSIONS)
        End Get
    End Property
    Public ReadOnly Property SessionNumber(ByVal dDate As Date) As Short Implements INSTradePeriodPC.SessionNumber
        Get
            Throw New NotSupportedException(NO_SESSIONS)
        End Get
    End Property
    Public ReadOnly Property AllSessions() As Boolean Implements INSTradePeriodPC.AllSessions
        Get
            Throw New NotSupportedException(NO_SESSIONS)
        End Get
    End Property
    Public ReadOnly Property NumBarsPerYear() As Integer Implements INSTradePeriodPC.NumBarsPerYear
        Get
            Throw New NotSupportedException(NO_SESSIONS)
        End Get
    End Property
    Public ReadOnly Property TimeZone() As enuNSTimeZone Implements INSTradePeriodPC.TimeZone
        Get
            Throw New NotSupportedException(NO_SESSIONS)
        End Get
    End Property
    Public ReadOnly Property HasOvernightSessions() As Boolean Implements INSTradePeriodPC.HasOvernightSessions
        Get
            Throw New NotSupportedException(NO_SESSIONS)
        End Get
    End Property
    Public Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean Implements INSTradePeriodPC.ValidateDate
        Throw New NotSupportedException(NO_SESSIONS)
    End Function
    Public Function InSession(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.InSession
        Throw New NotSupportedException(NO_SESSIONS)
    End Function
    Public Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZLocalToExchange
        Throw New NotSupportedException(NO_SESSIONS)
    End Function
    Public Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZExchangeToLocal
        Throw New NotSupportedException(NO_SESSIONS)
    End Function
    Public Function IsDuringDST(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsDuringDST
        Throw New NotSupportedException(NO_SESSIONS)
    End Function
    Public Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean Implements INSTradePeriodPC.AdjustDailyDate
        Throw New NotSupportedException(NO_SESSIONS)
    End Function
    Public Function IsHoliday(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsHoliday
        Throw New NotSupportedException(NO_SESSIONS)
    End Function
    Public Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date Implements INSTradePeriodPC.AdjustDateDST
        Throw New NotSupportedException(NO_SESSIONS)
    End Function
    Public Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer Implements INSTradePeriodPC.GetHolidays
        Throw New NotSupportedException(NO_SESSIONS)
    End Function
#End Region

End Class
