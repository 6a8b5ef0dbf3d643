''' <summary>
''' The exchange calendar of CTestDP: one bar a day from 2020-01-01, TBO = day number.
''' </summary>
Friend Class CTestTradePeriod
    Implements INSTradePeriodPC

    ''' <summary>
    ''' Keeps nothing from the data provider. The calendar below depends only on its fixed base
    ''' date, never on the bars.
    ''' </summary>
    Public Sub SetDP(ByVal oDP As COTDPBase) Implements INSTradePeriodPC.SetDP
    End Sub
    ''' <summary>
    ''' These read-only auto-properties, like those after SessionNumber and HasOvernightSessions,
    ''' are never set. Each returns its type's default: Nothing for the strings, 0 for the numbers,
    ''' False for the flags and the zero value of each enum.
    ''' </summary>
    Public ReadOnly Property Country As String Implements INSTradePeriodPC.Country
    Public ReadOnly Property Symbol As String Implements INSTradePeriodPC.Symbol
    Public ReadOnly Property Exchange() As String Implements INSTradePeriodPC.Exchange
        Get
            ' The only descriptive property with content; Country and Symbol stay Nothing.
            Return "TEST"
        End Get
    End Property
    Public ReadOnly Property Periodicity As enuPeriodicity Implements INSTradePeriodPC.Periodicity
    Public ReadOnly Property Compression As Short Implements INSTradePeriodPC.Compression
    Public ReadOnly Property BasePeriodicity As enuPeriodicity Implements INSTradePeriodPC.BasePeriodicity
    Public ReadOnly Property BaseCompression As Short Implements INSTradePeriodPC.BaseCompression
    Public ReadOnly Property Offset As Integer Implements INSTradePeriodPC.Offset
    Public ReadOnly Property TickSize As Double Implements INSTradePeriodPC.TickSize
    Public ReadOnly Property PriceModifier As Double Implements INSTradePeriodPC.PriceModifier
    Public ReadOnly Property NumSessions As Short Implements INSTradePeriodPC.NumSessions
    Public ReadOnly Property NumDailySessions As Short Implements INSTradePeriodPC.NumDailySessions
    ''' <summary>
    ''' As the Default property, this is what an indexer read of the period with a date and session
    ''' gets. Like SessionClose, it returns the Date default (midnight of 1/1/0001) for any input,
    ''' so no session has real open or close times.
    ''' </summary>
    Public Default ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionOpen
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionClose
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Nothing converts to 0 for a Short, so every date reports session 0.
    ''' </summary>
    Public ReadOnly Property SessionNumber(ByVal dDate As Date) As Short Implements INSTradePeriodPC.SessionNumber
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property AllSessions As Boolean Implements INSTradePeriodPC.AllSessions
    Public ReadOnly Property NumBarsPerYear As Integer Implements INSTradePeriodPC.NumBarsPerYear
    Public ReadOnly Property TimeZone As enuNSTimeZone Implements INSTradePeriodPC.TimeZone
    ''' <summary>
    ''' Returns the Date default, not dDate. So do the other date-making, date-moving and time-zone
    ''' functions below, so a caller that uses their result gets 1/1/0001.
    ''' </summary>
    Public Function MakeTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeTradeDate
        Return Nothing
    End Function
    ''' <summary>
    ''' Whole days from the base date: TBO 6 gives 2020-01-07 at midnight, which the tests write as
    ''' START.AddDays(6). A negative TBO gives a date before 2020.
    ''' </summary>
    Public Function ConvertTBOToDate(ByVal lTBO As Integer) As Date Implements INSTradePeriodPC.ConvertTBOToDate
        Return #1/1/2020#.AddDays(lTBO)
    End Function
    ''' <summary>
    ''' Inverse of ConvertTBOToDate for midnight dates. TotalDays may carry a fraction, and CInt
    ''' rounds to the nearest whole with halves to even: 2020-01-07 18:00 is 6.75 and gives 7, while
    ''' 2020-01-03 12:00 is 2.5 and gives 2. Every Date lies within a few million days of the base,
    ''' so the Integer cannot overflow.
    ''' </summary>
    Public Function ConvertDateToTBO(ByVal dDate As Date) As Integer Implements INSTradePeriodPC.ConvertDateToTBO
        Return CInt((dDate - #1/1/2020#).TotalDays)
    End Function
    Public Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date Implements INSTradePeriodPC.DateBarsAfter
        Return Nothing
    End Function
    Public Function PrevTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.PrevTradeDate
        Return Nothing
    End Function
    Public Function NextTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.NextTradeDate
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns 0 for any two dates, not their distance in bars.
    ''' </summary>
    Public Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer Implements INSTradePeriodPC.NumTradeBarsBetween
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns False and leaves dValidDate and lTBO as the caller passed them.
    ''' </summary>
    Public Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean Implements INSTradePeriodPC.ValidateDate
        Return Nothing
    End Function
    ''' <summary>
    ''' False for every date, as are IsDuringDST, IsValidDate and IsHoliday.
    ''' </summary>
    Public Function InSession(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.InSession
        Return Nothing
    End Function
    Public Function MakeOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeOpenDate
        Return Nothing
    End Function
    Public Function MakeCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeCloseDate
        Return Nothing
    End Function
    Public Function MakeBarOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarOpenDate
        Return Nothing
    End Function
    Public Function MakeBarCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarCloseDate
        Return Nothing
    End Function
    Public Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZLocalToExchange
        Return Nothing
    End Function
    Public Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZExchangeToLocal
        Return Nothing
    End Function
    Public Function IsDuringDST(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsDuringDST
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns False, and dAdjustDate keeps whatever the caller passed.
    ''' </summary>
    Public Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean Implements INSTradePeriodPC.AdjustDailyDate
        Return Nothing
    End Function
    Public Function IsValidDate(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsValidDate
        Return Nothing
    End Function
    Public Function IsHoliday(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsHoliday
        Return Nothing
    End Function
    ''' <summary>
    ''' Leaves both bounds as they were passed in.
    ''' </summary>
    Public Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date) Implements INSTradePeriodPC.GetDateBounds
    End Sub
    Public Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date Implements INSTradePeriodPC.AdjustDateDST
        Return Nothing
    End Function
    Public ReadOnly Property HasOvernightSessions As Boolean Implements INSTradePeriodPC.HasOvernightSessions
    ''' <summary>
    ''' Reports 0 holidays and does not touch either array.
    ''' </summary>
    Public Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer Implements INSTradePeriodPC.GetHolidays
        Return Nothing
    End Function
End Class
