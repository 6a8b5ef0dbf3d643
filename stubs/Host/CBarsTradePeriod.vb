''' <summary>
''' The trade calendar of the host's bars (the file's or a timeframe built from them): each bar is
''' a trade bar, stamped with its start, and its bar offset (TBO) is its record number; a date
''' belongs to the last bar that starts at or before it, or to the next bar where that one starts
''' the date's day, week or month. After the last bar the bars go on: every weekday (the usual
''' session of intraday bars in steps of the compression), week, month, quarter or year. A day's
''' session runs from its first to its last intraday bar. Time zones and holidays are not supplied.
''' </summary>
Public Class CBarsTradePeriod
    Implements INSTradePeriodPC

    Private ReadOnly moDP As CBarsDP

    Public Sub New(ByVal oDP As CBarsDP)
        moDP = oDP
    End Sub

    Private ReadOnly Property Intraday() As Boolean
        Get
            Return moDP.Periodicity = enuPeriodicity.enuPeriodMinutes
        End Get
    End Property

    ''' <summary>
    ''' The bar holding dDate; -1 before the first bar.
    ''' </summary>
    Public Function ConvertDateToTBO(ByVal dDate As Date) As Integer Implements INSTradePeriodPC.ConvertDateToTBO
        Dim nLast As Integer = moDP.NumRec - 1
        Dim nTBO As Integer = moDP.FindRecordByDate(dDate)
        If nTBO < nLast Then
            ' A daily or longer bar starts at its first trade time: an earlier time of its day belongs to it.
            If Not Intraday AndAlso Key(moDP.Date(nTBO + 1)) = Key(dDate) Then nTBO += 1
            Return nTBO
        End If
        Dim dBar As Date = moDP.Date(nLast)
        Do
            dBar = NextBar(dBar)
            If dBar > dDate Then Return nTBO
            nTBO += 1
        Loop
    End Function

    ''' <summary>
    ''' The start of bar lTBO; Nothing before the first bar.
    ''' </summary>
    Public Function ConvertTBOToDate(ByVal lTBO As Integer) As Date Implements INSTradePeriodPC.ConvertTBOToDate
        If lTBO < 0 Then Return Nothing
        If lTBO < moDP.NumRec Then Return moDP.Date(lTBO)
        Dim dBar As Date = moDP.Date(moDP.NumRec - 1)
        For nBar As Integer = moDP.NumRec To lTBO
            dBar = NextBar(dBar)
        Next
        Return dBar
    End Function

    Private Function Key(ByVal dDate As Date) As Date
        Return CBarsDP.PeriodKey(dDate, moDP.Periodicity, 1S, TimeSpan.Zero)
    End Function

    ''' <summary>
    ''' The start of the bar after dBar past the last bar: the next step of the compression within
    ''' the usual session, else the next weekday, week, month, quarter or year at the session open.
    ''' </summary>
    Private Function NextBar(ByVal dBar As Date) As Date
        Dim dDay As Date
        Select Case moDP.Periodicity
            Case enuPeriodicity.enuPeriodMinutes
                Dim dNext As Date = dBar.AddMinutes(moDP.Compression)
                If dNext.Date = dBar.Date AndAlso dNext.TimeOfDay <= moDP.SessionCloseTime Then Return dNext
                dDay = dBar.Date.AddDays(1)
            Case enuPeriodicity.enuPeriodWeekly : dDay = Key(dBar).AddDays(7)
            Case enuPeriodicity.enuPeriodMonthly : dDay = Key(dBar).AddMonths(1)
            Case enuPeriodicity.enuPeriodQuarterly : dDay = Key(dBar).AddMonths(3)
            Case enuPeriodicity.enuPeriodYearly : dDay = Key(dBar).AddYears(1)
            Case Else : dDay = dBar.Date.AddDays(1)
        End Select
        Do While dDay.DayOfWeek = DayOfWeek.Saturday OrElse dDay.DayOfWeek = DayOfWeek.Sunday
            dDay = dDay.AddDays(1)
        Loop
        Return dDay.Add(moDP.SessionOpenTime)
    End Function

    ''' <summary>
    ''' The daily calendar of intraday bars, whose days are their sessions.
    ''' </summary>
    Private ReadOnly Property Sessions() As INSTradePeriodPC
        Get
            Return moDP.TradePeriod(enuPeriodicity.enuPeriodDaily, 1)
        End Get
    End Property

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
    ''' <summary>
    ''' The open of the bar holding dDate; on intraday bars the open of its session.
    ''' </summary>
    Public Function MakeOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeOpenDate
        If Intraday Then Return Sessions.MakeOpenDate(dDate)
        Return MakeTradeDate(dDate)
    End Function
    ''' <summary>
    ''' The close of the bar holding dDate (its last intraday bar's time, or the usual session close
    ''' after the last bar); on intraday bars the close of its session.
    ''' </summary>
    Public Function MakeCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeCloseDate
        If Intraday Then Return Sessions.MakeCloseDate(dDate)
        Dim lTBO As Integer = ConvertDateToTBO(dDate)
        If lTBO < 0 Then Return Nothing
        If lTBO < moDP.NumRec Then Return moDP.CloseDate(lTBO)
        Return ConvertTBOToDate(lTBO).Date.Add(moDP.SessionCloseTime)
    End Function
    Public Function MakeBarOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarOpenDate
        Return MakeTradeDate(dDate)
    End Function
    Public Function MakeBarCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarCloseDate
        Return MakeTradeDate(dDate)
    End Function
    Public Function IsValidDate(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsValidDate
        Return ConvertDateToTBO(dDate) >= 0 AndAlso MakeTradeDate(dDate) = If(Intraday, dDate, dDate.Date)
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

#Region "Not supplied: session table, time zones, holidays"
    Private Const NO_SESSIONS As String = "the host stand-in's bars carry no session table, time zones or holidays"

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
    ''' <summary>
    ''' The bars of a year of the calendar above: every weekday (261 a year), with the usual session's bars on each for
    ''' intraday bars; 52 weeks, 12 months, 4 quarters.
    ''' </summary>
    Public ReadOnly Property NumBarsPerYear() As Integer Implements INSTradePeriodPC.NumBarsPerYear
        Get
            Select Case moDP.Periodicity
                Case enuPeriodicity.enuPeriodMinutes
                    Return 261 * (CInt((moDP.SessionCloseTime - moDP.SessionOpenTime).TotalMinutes) \ moDP.Compression + 1)
                Case enuPeriodicity.enuPeriodDaily : Return 261
                Case enuPeriodicity.enuPeriodWeekly : Return 52
                Case enuPeriodicity.enuPeriodMonthly : Return 12
                Case enuPeriodicity.enuPeriodQuarterly : Return 4
                Case enuPeriodicity.enuPeriodYearly : Return 1
            End Select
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
