' Keeps one instrument's weekly trading timetable, made of intraday sessions, daily sessions
' derived from them and holiday ranges, and maps any date onto the bar boundaries of minute,
' daily, weekly, monthly, quarterly and yearly bars. Sessions come in through AddSession, which
' converts from GMT to the exchange zone, or through SetSessions. ProcessSessions then merges them
' into daily sessions by weekday, converts the tables to the requested zone and reduces each
' session and daily-session time to its offset from the week base GetDateZero gives. The bar
' methods split each input date the same way into a week base and an offset, search the tables
' with the offset, and add the chosen offset back to the base by ticks, stepping seven days for
' the previous or next week. CalculatedTimeZone records which zone the arrays are in, so
' ConvertToTimeZone converts only on a change, and GetForTimezone converts a copy rather than this
' instance.
Imports EldeLin
Imports OSUtility

''' <summary>
''' The bar methods add stored session times to a week base by ticks, which gives meaningful dates
''' only once ProcessSessions has reduced those times to offsets, or when they were copied in that
''' form through SetSessions.
''' </summary>
Friend Class CTradePeriod


    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private moTimeZone As OSExchangeMgr.CTimeZone
    ''' <summary>
    ''' Starts at -1, so unless CalculatedTimeZone is set first, the first ConvertToTimeZone call
    ''' with any other zone passes -1 to ConvertDate as the source zone.
    ''' </summary>
    Private mnCalculatedTimeZone As enuNSTimeZone = -1
    Private mdTickSize As Double
    Private mdPriceModifier As Double
    'Standard Sessions
    Private mnNumSessions As Integer
    ''' <summary>
    ''' AddSession stores full dates here; ProcessSessions later replaces each entry with its offset
    ''' from the week base, and that offset form is what the lookups compare against dDiffDateZero.
    ''' The session lookups assume the opens ascend in array order.
    ''' </summary>
    Private madSessionOpen() As Date 'in Exchange Time
    Private madSessionClose() As Date 'in Exchange Time
    'Daily Gradeing Sessions
    Private madDailySessionOpen() As Date 'in Exchange Time
    Private madDailySessionClose() As Date 'in Exchange Time
    Private mnNumDailySessions As Integer
    'Trade in Weekend
    Private mnDailyBarsInWeekend As enuDailyBarsInWeekend
    'Holidays
    Private mnNumHolidays As Integer
    ''' <summary>
    ''' Inclusive ranges tested by IsHoliday; AddHoliday stores them in exchange time after FixDate,
    ''' and ConvertToTimeZone shifts them along with the session arrays.
    ''' </summary>
    Private madHolidayStart() As Date 'in Exchange Time
    Private madHolidayEnd() As Date 'in Exchange Time

    Private mbAllSessions As Boolean
    ''' <summary>
    ''' Set by ProcessSessions when any session opens and closes on different weekdays.
    ''' </summary>
    Private mbOvernightSessions As Boolean

    Public Property Symbol() As String
        Get
            Symbol = msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property

    Public Property Country() As String
        Get
            Country = msCountry
        End Get
        Set(ByVal Value As String)
            msCountry = Value
        End Set
    End Property

    Public Property DailyBarsInWeekend() As enuDailyBarsInWeekend
        Get
            DailyBarsInWeekend = mnDailyBarsInWeekend
        End Get
        Set(ByVal Value As enuDailyBarsInWeekend)
            mnDailyBarsInWeekend = Value
        End Set
    End Property

    Public Property Exchange() As String
        Get
            Exchange = msExchange
        End Get
        Set(ByVal Value As String)
            msExchange = Value
        End Set
    End Property

    Public Property TimeZone() As CTimeZone
        Get
            TimeZone = moTimeZone
        End Get
        Set(ByVal Value As CTimeZone)
            moTimeZone = Value
        End Set
    End Property

    Public Property CalculatedTimeZone() As enuNSTimeZone
        Get
            CalculatedTimeZone = mnCalculatedTimeZone
        End Get
        Set(ByVal Value As enuNSTimeZone)
            mnCalculatedTimeZone = Value
        End Set
    End Property

    Public Property TickSize() As Double
        Get
            TickSize = mdTickSize
        End Get
        Set(ByVal Value As Double)
            mdTickSize = Value
        End Set
    End Property

    Public Property PriceModifier() As Double
        Get
            Return mdPriceModifier
        End Get
        Set(ByVal Value As Double)
            ' Values at or below zero or above one million are replaced by 1, so 0 or -2 store 1.0
            ' while 0.01 is kept.
            If Value <= 0.0# Or Value > 1000000.0# Then
                Value = 1.0#
            End If
            mdPriceModifier = Value
        End Set
    End Property

    Public Property AllSessions() As Boolean
        Get
            AllSessions = mbAllSessions
        End Get
        Set(ByVal Value As Boolean)
            mbAllSessions = Value
        End Set
    End Property

    Public Property NumSessions() As Integer
        Get
            NumSessions = mnNumSessions
        End Get
        Set(ByVal Value As Integer)
            mnNumSessions = Value
            ' ReDim Preserve keeps the existing times and leaves any new slots at the default Date
            ' value; setting 0 gives empty arrays, and the daily sessions are not touched.
            ReDim Preserve madSessionOpen(0 To CInt(mnNumSessions - 1))
            ReDim Preserve madSessionClose(0 To CInt(mnNumSessions - 1))
        End Set
    End Property

    Public ReadOnly Property NumDailySessions() As Integer
        Get
            NumDailySessions = mnNumDailySessions
        End Get
    End Property

    Public ReadOnly Property HasOvernightSessions() As Boolean
        Get
            HasOvernightSessions = mbOvernightSessions
        End Get
    End Property

    ''' <summary>
    ''' As the Default property, indexing the object directly, as in oPeriod(0), reads or writes a
    ''' session open time; the index is zero-based and must be below NumSessions.
    ''' </summary>
    Default Public Property SessionOpen(ByVal nIndex As Integer) As Date
        Get
            SessionOpen = madSessionOpen(nIndex)
        End Get
        Set(ByVal Value As Date)
            ' Only the setter passes through FixDate; the getter returns the stored value as it
            ' is.
            madSessionOpen(nIndex) = FixDate(Value)
        End Set
    End Property

    Public Property SessionClose(ByVal nIndex As Integer) As Date
        Get
            SessionClose = madSessionClose(nIndex)
        End Get
        Set(ByVal Value As Date)
            madSessionClose(nIndex) = FixDate(Value)
        End Set
    End Property

    ''' <summary>
    ''' moTimeZone must be set before this call because both times are converted from GMT into its
    ''' Id; unlike AddHoliday the results are stored without FixDate. The session is appended at the
    ''' end, so sessions should be added in time order for the lookups that scan opens in array
    ''' order.
    ''' </summary>
    Public Sub AddSession(ByVal dOpen As Date, ByVal dClose As Date)

        mnNumSessions = mnNumSessions + 1

        ReDim Preserve madSessionOpen(0 To CInt(mnNumSessions - 1))
        ReDim Preserve madSessionClose(0 To CInt(mnNumSessions - 1))

        'In Exchange Time
        madSessionOpen(mnNumSessions - 1) = goTZManager.ConvertDate(dOpen, enuNSTimeZone.enuTZGMT, moTimeZone.Id, False)
        madSessionClose(mnNumSessions - 1) = goTZManager.ConvertDate(dClose, enuNSTimeZone.enuTZGMT, moTimeZone.Id, False)

    End Sub

    ''' <summary>
    ''' Copies the given values as they are, with no zone conversion or FixDate. adOpen and adClose
    ''' may be Nothing when nNumSessions is 0; the stored arrays then become empty.
    ''' </summary>
    Public Sub SetSessions(ByVal nNumSessions As Integer, ByVal adOpen() As Date, ByVal adClose() As Date)
        ' A new array is allocated on each call and Array.Copy copies the Date values, so later
        ' changes to adOpen or adClose do not reach this instance.
        ReDim madSessionOpen(0 To nNumSessions - 1)
        ReDim madSessionClose(0 To nNumSessions - 1)
        If nNumSessions > 0 Then
            Array.Copy(adOpen, 0, madSessionOpen, 0, nNumSessions)
            Array.Copy(adClose, 0, madSessionClose, 0, nNumSessions)
        End If
        mnNumSessions = nNumSessions
    End Sub

    Public Sub SetDailySessions(ByVal nNumSessions As Integer, ByVal adOpen() As Date, ByVal adClose() As Date)
        ' Copies into new arrays the same way SetSessions does, with no conversion; nNumSessions
        ' of 0 leaves both daily arrays empty.
        ReDim madDailySessionOpen(0 To nNumSessions - 1)
        ReDim madDailySessionClose(0 To nNumSessions - 1)
        If nNumSessions > 0 Then
            Array.Copy(adOpen, 0, madDailySessionOpen, 0, nNumSessions)
            Array.Copy(adClose, 0, madDailySessionClose, 0, nNumSessions)
        End If
        mnNumDailySessions = nNumSessions
    End Sub

    Public Sub SetHolidays(ByVal nNumHolidays As Integer, ByVal adOpen() As Date, ByVal adClose() As Date)

        ' Replaces all holidays at once, with the same copy into new arrays and without the GMT
        ' conversion or FixDate that AddHoliday applies.
        ReDim madHolidayStart(0 To nNumHolidays - 1)
        ReDim madHolidayEnd(0 To nNumHolidays - 1)
        If nNumHolidays > 0 Then
            Array.Copy(adOpen, 0, madHolidayStart, 0, nNumHolidays)
            Array.Copy(adClose, 0, madHolidayEnd, 0, nNumHolidays)
        End If
        mnNumHolidays = nNumHolidays
    End Sub
    Public Sub AddHoliday(ByVal dStart As Date, ByVal dEnd As Date)

        ' Callers pass GMT times, which are converted into the exchange zone and then passed
        ' through FixDate; moTimeZone must already be set. Duplicates are not checked and simply
        ' add another range.
        mnNumHolidays = mnNumHolidays + 1

        ReDim Preserve madHolidayStart(0 To mnNumHolidays - 1)
        ReDim Preserve madHolidayEnd(0 To mnNumHolidays - 1)

        'In Exchange Time
        dStart = goTZManager.ConvertDate(dStart, enuNSTimeZone.enuTZGMT, moTimeZone.Id, False)
        dEnd = goTZManager.ConvertDate(dEnd, enuNSTimeZone.enuTZGMT, moTimeZone.Id, False)
        madHolidayStart(mnNumHolidays - 1) = FixDate(dStart)
        madHolidayEnd(mnNumHolidays - 1) = FixDate(dEnd)

    End Sub

    Public Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer

        ' Arrays are reference types, so the caller receives the very arrays this instance holds
        ' and writing into them changes its holidays; when no holidays were ever set the arrays
        ' are Nothing and the count is 0.
        adHolidayStart = madHolidayStart
        adHolidayEnd = madHolidayEnd

        Return mnNumHolidays

    End Function


    Public Function GetForTimezone(ByVal nTimeZone As enuNSTimeZone) As CTradePeriod

        Dim oTradeTimes As CTradePeriod

        oTradeTimes = New CTradePeriod

        oTradeTimes.Symbol = msSymbol
        oTradeTimes.Country = msCountry
        oTradeTimes.Exchange = msExchange
        oTradeTimes.TimeZone = moTimeZone
        oTradeTimes.TickSize = mdTickSize
        oTradeTimes.PriceModifier = mdPriceModifier
        ' SetSessions below allocates the session arrays again, so this line only sets the count
        ' ahead of that.
        oTradeTimes.NumSessions = mnNumSessions
        oTradeTimes.AllSessions = mbAllSessions
        oTradeTimes.DailyBarsInWeekend = mnDailyBarsInWeekend
        ' Copied before ConvertToTimeZone so the copy converts from the zone this instance is
        ' currently in; because the Set calls copied the arrays, that conversion leaves this
        ' instance's times unchanged.
        oTradeTimes.CalculatedTimeZone = mnCalculatedTimeZone

        oTradeTimes.SetSessions(mnNumSessions, madSessionOpen, madSessionClose)
        oTradeTimes.SetDailySessions(mnNumDailySessions, madDailySessionOpen, madDailySessionClose)
        oTradeTimes.SetHolidays(mnNumHolidays, madHolidayStart, madHolidayEnd)

        ' When nTimeZone equals the copied zone the conversion is skipped and the copy keeps the
        ' same times.
        oTradeTimes.ConvertToTimeZone(nTimeZone)

        Return oTradeTimes

    End Function

    Public Sub ProcessSessions(ByVal nTimeZone As enuNSTimeZone)

        Dim nStartDayOfWeek As Integer
        Dim nEndDayOfWeek As Integer
        Dim nIndex As Integer
        Dim bIsDailySession As Boolean

        ' Reset here and rebuilt only when there are sessions; with mnNumSessions of 0 the method
        ' returns leaving the daily sessions, the zone and the stored times as they were.
        mbOvernightSessions = False

        If mnNumSessions > 0 Then

            ' The daily arrays are sized for the worst case of one daily session per session and
            ' trimmed after the loop.
            mnNumDailySessions = 0
            'Can't have more DailySession than Sessions
            ReDim madDailySessionOpen(0 To CInt(mnNumSessions - 1))
            ReDim madDailySessionClose(0 To CInt(mnNumSessions - 1))

            For nIndex = 0 To mnNumSessions - 1

                ' Weekday uses the default Sunday start, so 1 is Sunday and 7 is Saturday in the
                ' tests below.
                nStartDayOfWeek = Weekday(madSessionOpen(nIndex))
                nEndDayOfWeek = Weekday(madSessionClose(nIndex))

                mbOvernightSessions = mbOvernightSessions Or (nStartDayOfWeek <> nEndDayOfWeek)

                ' A True bIsDailySession marks a session left out of the daily sessions. With
                ' enuNoDailyBarsInWeekend and the default case, a session lying wholly on Saturday
                ' or Sunday is dropped; enuDailyBarsSaturday drops only Sunday ones,
                ' enuDailyBarsSunday only Saturday ones, and enuDailyBarsBothSundaySaturday keeps
                ' all.
                Select Case mnDailyBarsInWeekend
                    Case enuDailyBarsInWeekend.enuNoDailyBarsInWeekend
                        bIsDailySession = (nStartDayOfWeek = 1 Or nStartDayOfWeek = 7) And (nEndDayOfWeek = 1 Or nEndDayOfWeek = 7)
                    Case enuDailyBarsInWeekend.enuDailyBarsSaturday
                        bIsDailySession = (nStartDayOfWeek = 1) And (nEndDayOfWeek = 1)
                    Case enuDailyBarsInWeekend.enuDailyBarsSunday
                        bIsDailySession = (nStartDayOfWeek = 7) And (nEndDayOfWeek = 7)
                    Case enuDailyBarsInWeekend.enuDailyBarsBothSundaySaturday
                        bIsDailySession = False
                    Case Else
                        bIsDailySession = (nStartDayOfWeek = 1 Or nStartDayOfWeek = 7) And (nEndDayOfWeek = 1 Or nEndDayOfWeek = 7)
                End Select

                If Not bIsDailySession Then
                    If mnNumDailySessions = 0 Then
                        madDailySessionOpen(mnNumDailySessions) = madSessionOpen(nIndex)
                        madDailySessionClose(mnNumDailySessions) = madSessionClose(nIndex)
                        mnNumDailySessions += 1
                    ElseIf nStartDayOfWeek > Weekday(madDailySessionOpen(mnNumDailySessions - 1)) Then
                        madDailySessionOpen(mnNumDailySessions) = madSessionOpen(nIndex)
                        madDailySessionClose(mnNumDailySessions) = madSessionClose(nIndex)
                        mnNumDailySessions += 1
                    Else
                        madDailySessionClose(mnNumDailySessions - 1) = madSessionClose(nIndex)
                    End If
                End If
            Next

            ' If every session was dropped the bounds become 0 To -1, leaving empty daily arrays.
            ReDim Preserve madDailySessionOpen(0 To mnNumDailySessions - 1)
            ReDim Preserve madDailySessionClose(0 To mnNumDailySessions - 1)

            'If the exchange timezone is not the outgoing preferred timezone convert,
            'note, some of the times are exchange though
            If mnCalculatedTimeZone <> nTimeZone Then
                ' Conversion runs before the rounding below, so ConvertDate sees the times as they
                ' were stored before rounding.
                ConvertToTimeZone(nTimeZone)
            End If

            'Round the Sessions
            For nIndex = 0 To mnNumSessions - 1
                ' GetDateZero's return value is discarded; each element is overwritten through the
                ' ByRef second argument with its offset from its own week base. That is the same
                ' form MakeTradeDate gets in dDiffDateZero, so later lookups can compare it
                ' directly and add it back to a base by ticks.
                GetDateZero(madSessionOpen(nIndex), madSessionOpen(nIndex))
                GetDateZero(madSessionClose(nIndex), madSessionClose(nIndex))
            Next

            'Round the DailySessions
            For nIndex = 0 To mnNumDailySessions - 1
                GetDateZero(madDailySessionOpen(nIndex), madDailySessionOpen(nIndex))
                GetDateZero(madDailySessionClose(nIndex), madDailySessionClose(nIndex))
            Next

        End If

    End Sub

    Friend Sub ConvertToTimeZone(ByVal nTimeZone As enuNSTimeZone)

        Dim nIndex As Integer

        ' Does nothing when the arrays are already in nTimeZone, so repeated calls with the same
        ' zone leave the times alone. Storing nTimeZone at the end keeps the field in step with
        ' the arrays; without it the next call would convert from the old zone again.
        If mnCalculatedTimeZone <> nTimeZone Then
            'Convert each Session
            For nIndex = 0 To mnNumSessions - 1
                ' Sessions and daily sessions pass False as the last ConvertDate argument while
                ' the holidays below pass True, so the two groups go through ConvertDate in
                ' different modes.
                madSessionOpen(nIndex) = goTZManager.ConvertDate(madSessionOpen(nIndex), mnCalculatedTimeZone, nTimeZone, False)
                madSessionClose(nIndex) = goTZManager.ConvertDate(madSessionClose(nIndex), mnCalculatedTimeZone, nTimeZone, False)
            Next
            'Convert each DailySession
            For nIndex = 0 To mnNumDailySessions - 1
                madDailySessionOpen(nIndex) = goTZManager.ConvertDate(madDailySessionOpen(nIndex), mnCalculatedTimeZone, nTimeZone, False)
                madDailySessionClose(nIndex) = goTZManager.ConvertDate(madDailySessionClose(nIndex), mnCalculatedTimeZone, nTimeZone, False)
            Next
            'Convert each Holidays
            For nIndex = 0 To mnNumHolidays - 1

                'Bug 555:Holidays do not change the Date or the Time according with the timezone
                'set bRound to True
                madHolidayStart(nIndex) = goTZManager.ConvertDate(madHolidayStart(nIndex), mnCalculatedTimeZone, nTimeZone, True)
                madHolidayEnd(nIndex) = goTZManager.ConvertDate(madHolidayEnd(nIndex), mnCalculatedTimeZone, nTimeZone, True)
            Next

            mnCalculatedTimeZone = nTimeZone
        End If

    End Sub

    ''' <summary>
    ''' Returns the start of the bar of the given periodicity and compression that contains dDate,
    ''' after splitting dDate into a week base and an offset. Dates before 1900 return #12:00:00
    ''' AM#, the lowest Date value, which NumTradeBarsBetween relies on to stop walking back.
    ''' </summary>
    Public Function MakeTradeDate(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bIgnoreHolidays As Boolean) As Date

        Dim dAnswer As Date
        Dim dDateZero As Date
        Dim dDiffDateZero As Date
        Dim nSession As Integer
        Dim bIsDataMatchHour As Boolean
        Dim nMonth As Integer
        Dim nYear As Integer
        Dim nQuarter As Integer
        Dim nComapareCount As Integer
        Dim dTrialDate As Date
        Dim bMtd As Boolean
        Dim bFound As Boolean

        If dDate < #1/1/1900# Then
            MakeTradeDate = #12:00:00 AM#
            Exit Function
        End If

        'Convert the specified date to Exchange Time
        dDateZero = GetDateZero(FixDate(dDate), dDiffDateZero)

        nComapareCount = nCompression

        Select Case nPeriodicity
            Case enuPeriodicity.enuPeriodMinutes
                ' Before the week's first session open the bar belongs to the last session of the
                ' previous week, so the base moves back seven days and GetLastBarDate supplies
                ' that session's final bar.
                If dDiffDateZero < madSessionOpen(0) Then
                    'Before the first session for the week
                    'Need to go to the previous weeks last session's lastBarDate
                    dDateZero = dDateZero.AddDays(-7)
                    dAnswer = GetLastBarDate(dDateZero, mnNumSessions - 1, nPeriodicity, nCompression)
                Else
                    ' The session number is the last one opening at or before the offset;
                    ' bIsDataMatchHour tells whether the offset falls inside it or in the gap
                    ' after its close.
                    nSession = GetTradeSessionNumber(dDiffDateZero, nPeriodicity, bIsDataMatchHour)
                    If bIsDataMatchHour Then
                        'Is DataMatchHour in the open/closed
                        dAnswer = GetMostRecentBarDate(dDiffDateZero, dDateZero, nSession, nPeriodicity, nCompression)
                    Else
                        ' Between sessions the answer is the last bar of the session that closed
                        ' most recently; a negative number moves to the previous week's last
                        ' session.
                        If nSession < 0 Then
                            'is in the week-end
                            dDateZero = dDateZero.AddDays(-7)
                            nSession = mnNumSessions - 1
                        End If
                        dAnswer = GetLastBarDate(dDateZero, nSession, nPeriodicity, nCompression)
                    End If
                End If
            Case enuPeriodicity.enuPeriodDaily
                'Is it in the current week, before this sessions last bar
                For nSession = mnNumDailySessions - 1 To 0 Step -1
                    If dDiffDateZero.CompareTo(madDailySessionOpen(nSession)) >= 0 Then
                        bFound = True
                        Exit For
                    End If
                Next
                If Not bFound Then
                    dDateZero = dDateZero.AddDays(-7)
                    nSession = mnNumDailySessions - 1
                End If
                If nSession < 0 Then
                    nSession = 0
                End If
                ' The daily open is stored as an offset, so adding the week base's ticks turns it
                ' into the full bar date.
                dAnswer = madDailySessionOpen(nSession).AddTicks(dDateZero.Ticks)
                'Bug 2420:For the Compression in Daily with Holidow in Verify
                'Get the date - nCompression days of trading -> for M30,W10
                If nComapareCount > 1 Then
                    ' When the starting bar is itself a holiday the count grows by one, so that
                    ' bar does not count toward the compression.
                    If bIgnoreHolidays = False Then
                        If IsHoliday(dAnswer) = True Then
                            nComapareCount = nComapareCount + 1
                        End If
                    End If
                    ' Each pass steps one day before the current bar and takes that day's daily
                    ' bar; the count drops only for non-holiday bars unless bIgnoreHolidays. With
                    ' daily sessions Monday to Friday, nCompression 3 and a Wednesday start, the
                    ' passes reach Tuesday and then Monday; if Tuesday is a holiday they go on to
                    ' the previous Friday.
                    While nComapareCount > 1
                        dAnswer = MakeTradeDate(dAnswer.AddDays(-1), enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                        If bIgnoreHolidays = True Then
                            nComapareCount = nComapareCount - 1
                        Else
                            If IsHoliday(dAnswer) = False Then
                                nComapareCount = nComapareCount - 1
                            End If
                        End If
                    End While
                End If
            Case enuPeriodicity.enuPeriodWeekly
                'Start of current week + mnNumSessions
                If dDiffDateZero.CompareTo(madDailySessionOpen(0)) < 0 Then
                    ' Compression matters here only when the offset is before the week's first
                    ' daily open; otherwise the answer is the current week's first daily bar
                    ' whatever nCompression is.
                    dDateZero = dDateZero.AddDays(-7 * nCompression)
                End If
                dAnswer = madDailySessionOpen(0).AddTicks(dDateZero.Ticks)
            Case enuPeriodicity.enuPeriodMonthly

                ' Starts from the daily bar holding dDate. The inner loop walks back one daily bar
                ' at a time, with DATE_SECOND pushing each step into the preceding bar, and
                ' dAnswer keeps the last date still inside the month, so it ends on that month's
                ' earliest reached date. Each outer pass uses one unit of compression and
                ' continues into the previous month.
                dTrialDate = MakeTradeDate(dDate, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                bMtd = False

                Do
                    nMonth = dTrialDate.Month
                    Do
                        dAnswer = dTrialDate
                        dTrialDate = MakeTradeDate(dTrialDate.Subtract(DATE_SECOND), enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                        ' A date later than the 3rd jumps straight to the 3rd of its month,
                        ' keeping the time of day, so a start on the 20th needs only a few daily
                        ' steps after the jump to reach the month boundary. The jump can land on a
                        ' date that is not a bar, which bMtd records.
                        If dTrialDate.Day > 3 Then
                            dTrialDate = DateSerial(Year(dTrialDate), Month(dTrialDate), 3).Add(dTrialDate.TimeOfDay)
                            bMtd = True
                        End If
                    Loop While nMonth = dTrialDate.Month
                    nComapareCount = nComapareCount - 1
                Loop While nComapareCount > 0

                ' After a jump dAnswer may not be a real bar, so it is snapped to the daily bar at
                ' or before it; if that falls in the previous month, the next daily bar is taken
                ' instead, keeping the answer in the intended month.
                If bMtd Then
                    dTrialDate = dAnswer
                    dAnswer = MakeTradeDate(dTrialDate, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                    If dAnswer.Month <> dTrialDate.Month Then
                        dAnswer = MakeNextTradeDate(dTrialDate, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                    End If
                End If

            Case enuPeriodicity.enuPeriodQuarterly

                dTrialDate = MakeTradeDate(dDate, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                bMtd = False

                Do
                    ' Same walk as the monthly case with quarters in place of months; the jump to
                    ' the 3rd still applies, so the walk crosses the months of a quarter one month
                    ' boundary at a time.
                    nQuarter = Quarter(dTrialDate)
                    Do
                        dAnswer = dTrialDate
                        dTrialDate = MakeTradeDate(dTrialDate.Subtract(DATE_SECOND), enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                        If dTrialDate.Day > 3 Then
                            dTrialDate = DateSerial(Year(dTrialDate), Month(dTrialDate), 3).Add(dTrialDate.TimeOfDay)
                            bMtd = True
                        End If
                    Loop While nQuarter = Quarter(dTrialDate)
                    nComapareCount = nComapareCount - 1
                Loop While nComapareCount > 0

                If bMtd Then
                    dTrialDate = dAnswer
                    dAnswer = MakeTradeDate(dTrialDate, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                    If Quarter(dAnswer) <> Quarter(dTrialDate) Then
                        dAnswer = MakeNextTradeDate(dTrialDate, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                    End If
                End If

            Case enuPeriodicity.enuPeriodYearly

                dTrialDate = MakeTradeDate(dDate, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                bMtd = False

                Do
                    nYear = dTrialDate.Year
                    Do
                        dAnswer = dTrialDate
                        dTrialDate = MakeTradeDate(dTrialDate.Subtract(DATE_SECOND), enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                        If dTrialDate.Day > 3 Then
                            dTrialDate = DateSerial(Year(dTrialDate), Month(dTrialDate), 3).Add(dTrialDate.TimeOfDay)
                            bMtd = True
                        End If
                        ' For years the walk also moves any date after January to January, keeping
                        ' the day, so a mid-year start reaches early January within a few steps.
                        If Month(dTrialDate) > 1 Then
                            dTrialDate = DateSerial(Year(dTrialDate), 1, dTrialDate.Day).Add(dTrialDate.TimeOfDay)
                            bMtd = True
                        End If
                    Loop While nYear = dTrialDate.Year
                    nComapareCount = nComapareCount - 1
                Loop While nComapareCount > 0

                If bMtd Then
                    dTrialDate = dAnswer
                    dAnswer = MakeTradeDate(dTrialDate, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                    If dAnswer.Year <> dTrialDate.Year Then
                        dAnswer = MakeNextTradeDate(dTrialDate, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                    End If
                End If

            Case Else
                ' Raises an error numbered vbObjectError plus 1000 for any periodicity not handled
                ' above.
                Err.Raise(vbObjectError + 1000, "CTradePeriod.MakeTradeDate", "Invalid PC: " & nPeriodicity & "/" & nCompression)
        End Select

        'Convert the specified date to Exchange Time
        MakeTradeDate = FixDate(dAnswer)

    End Function

    ''' <summary>
    ''' Returns the start of the bar following the one that contains dDate, using the same week base
    ''' and offset split as MakeTradeDate; dates before 1900 give #12:00:00 AM#.
    ''' </summary>
    Public Function MakeNextTradeDate(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bIgnoreHolidays As Boolean) As Date

        Dim dNextBarDate As Date
        Dim dDateZero As Date
        Dim dDiffDateZero As Date
        Dim nSession As Integer
        Dim bIsDataMatchHour As Boolean
        Dim nComapareCount As Integer
        Dim dFixed As Date
        Dim nMonth As Integer
        Dim nYear As Integer

        If dDate < #1/1/1900# Then
            MakeNextTradeDate = #12:00:00 AM#
            Exit Function
        End If

        'Convert the specified date to Exchange Time
        dDate = FixDate(dDate)

        dDateZero = GetDateZero(dDate, dDiffDateZero)

        nComapareCount = nCompression

        dFixed = dDate

        Select Case nPeriodicity
            Case enuPeriodicity.enuPeriodMinutes
                ' At or past the close of the week's last session, within DATE_EPSILON, the next
                ' bar is the first session open of the following week.
                bIsDataMatchHour = False
                'Has the session moved to the next week
                If dDiffDateZero.Ticks - madSessionClose(mnNumSessions - 1).Ticks >= -DATE_EPSILON.Ticks Then
                    dDateZero = dDateZero.AddDays(7)
                    dNextBarDate = dDateZero.AddTicks(madSessionOpen(0).Ticks)
                Else
                    nSession = GetTradeSessionNumber(dDiffDateZero, nPeriodicity, bIsDataMatchHour)
                    If bIsDataMatchHour Then
                        'Within a sessions open/close
                        dNextBarDate = dDiffDateZero.AddTicks(dDateZero.Ticks)
                        'Hack just to see if this bar is OK
                        dNextBarDate = MakeTradeDate(dNextBarDate, nPeriodicity, nCompression, bIgnoreHolidays)
                        ' The date is first snapped to its bar start by MakeTradeDate and moved on
                        ' by one compression; dFixed makes the same step on the offset so it can
                        ' be compared with the session close. With a 09:30 open, 30-minute bars
                        ' and a 16:00 close, an offset of 15:40 gives dFixed 16:10, past the
                        ' close, so the answer moves to the next session open instead of 16:00.
                        dNextBarDate = dNextBarDate.AddMinutes(nCompression)
                        dFixed = dDiffDateZero.AddMinutes(nCompression)

                        If dFixed.Ticks - madSessionClose(nSession).Ticks >= -DATE_EPSILON.Ticks Then
                            'Lets add this up then
                            'Is it the last session in the week
                            If nSession >= mnNumSessions - 1 Then
                                'Move to the next week and the first session
                                dDateZero = dDateZero.AddDays(7)
                                dNextBarDate = dDateZero.AddTicks(madSessionOpen(0).Ticks)
                            Else
                                'Move to the next session
                                dNextBarDate = dDateZero.AddTicks(madSessionOpen(nSession + 1).Ticks)
                            End If
                        End If
                    Else
                        ' Between sessions the next bar opens the following session; when the
                        ' offset is before the week's first open the session number is -1, so this
                        ' picks session 0.
                        dNextBarDate = dDateZero.AddTicks(madSessionOpen(nSession + 1).Ticks)
                    End If
                End If
            Case enuPeriodicity.enuPeriodDaily

                'Is it the last session in a week
                'Has it moved to the next week
                For nSession = 0 To mnNumDailySessions - 1
                    ' Finds the first daily session opening more than DATE_EPSILON after the
                    ' offset, so a date exactly at a daily open moves on to the next one.
                    If dDiffDateZero.Ticks - madDailySessionOpen(nSession).Ticks < -DATE_EPSILON.Ticks Then
                        bIsDataMatchHour = True
                        Exit For
                    End If
                Next

                ' When the loop ends without a match nSession equals the daily-session count,
                ' which is why it is reset to 0 for the next week.
                If Not bIsDataMatchHour Then       'Last session in week is old -> next week
                    dDateZero = dDateZero.AddDays(7)
                    nSession = 0
                End If
                dNextBarDate = madDailySessionOpen(nSession).AddTicks(dDateZero.Ticks)
                'Bug 2420:For the Compression in Daily with Holidow in Verify
                If nComapareCount > 1 Then
                    If bIgnoreHolidays = False Then
                        If IsHoliday(dNextBarDate) = True Then
                            nComapareCount = nComapareCount + 1
                        End If
                    End If
                    ' Steps forward one daily bar per pass, counting only non-holiday bars unless
                    ' bIgnoreHolidays, mirroring the backward walk in MakeTradeDate; a starting
                    ' bar that is a holiday first adds one to the count.
                    While nComapareCount > 1
                        dNextBarDate = MakeNextTradeDate(dNextBarDate, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                        If bIgnoreHolidays = True Then
                            nComapareCount = nComapareCount - 1
                        Else
                            If IsHoliday(dNextBarDate) = False Then
                                nComapareCount = nComapareCount - 1
                            End If
                        End If
                    End While
                End If

            Case enuPeriodicity.enuPeriodWeekly
                ' Moves forward by nCompression whole weeks and lands on that week's first daily
                ' open.
                dDateZero = dDateZero.AddDays(7 * nCompression)
                dNextBarDate = madDailySessionOpen(0).AddTicks(dDateZero.Ticks)
            Case enuPeriodicity.enuPeriodMonthly
                Do
                    nMonth = Month(dFixed)
                    nYear = Year(dFixed)
                    ' Each pass moves to midnight on the first calendar day of the next month and,
                    ' if that instant does not start a daily bar, on to the next daily bar. From a
                    ' December date the first pass gives 1 January of the next year.
                    If nMonth = 12 Then
                        nMonth = 1
                        nYear = nYear + 1
                    Else
                        nMonth = nMonth + 1
                    End If
                    dFixed = DateSerial(nYear, nMonth, 1)
                    If dFixed <> MakeTradeDate(dFixed, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays) Then
                        dFixed = MakeNextTradeDate(dFixed, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                    End If
                    nComapareCount = nComapareCount - 1
                Loop While nComapareCount > 0
                dNextBarDate = dFixed
            Case enuPeriodicity.enuPeriodQuarterly

                Do
                    nMonth = Month(dFixed)
                    nYear = Year(dFixed)
                    If nMonth >= 10 Then
                        nMonth = 1
                        nYear = nYear + 1
                    Else
                        ' Maps a month to the first month of the next quarter: May gives (4 \ 3) *
                        ' 3 + 4 = 7, so July; months 10 to 12 roll over to January of the next
                        ' year.
                        nMonth = (nMonth - 1) \ 3 * 3 + 4
                    End If
                    dFixed = DateSerial(nYear, nMonth, 1)
                    If dFixed <> MakeTradeDate(dFixed, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays) Then
                        dFixed = MakeNextTradeDate(dFixed, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                    End If
                    nComapareCount = nComapareCount - 1
                Loop While nComapareCount > 0
                dNextBarDate = dFixed

            Case enuPeriodicity.enuPeriodYearly
                ' Years are added in one step from dDate's calendar year, so nCompression 2 from
                ' any date in a year gives 1 January two years later, moved to the next daily bar
                ' when that day does not start one.
                dNextBarDate = DateSerial(Year(dDate) + nComapareCount, 1, 1)
                If dNextBarDate <> MakeTradeDate(dNextBarDate, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays) Then
                    dNextBarDate = MakeNextTradeDate(dNextBarDate, enuPeriodicity.enuPeriodDaily, 1, bIgnoreHolidays)
                End If
            Case Else
                Err.Raise(vbObjectError + 1000, "CTradePeriod.MakeNextTradeDate", "Invalid PC: " & nPeriodicity & "/" & nCompression)
        End Select

        'Convert the specified date to Exchange Time
        MakeNextTradeDate = FixDate(dNextBarDate)

    End Function

    ''' <summary>
    ''' Counts the bars between dDate1 and dDate2; dates before 1900 give 0. Monthly, quarterly and
    ''' yearly use calendar DateDiff and ignore compression and holidays, so 31 January to 1
    ''' February counts one month.
    ''' </summary>
    Public Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bIgnoreHolidays As Boolean) As Integer

        Dim dDate1Zero As Date
        Dim dDate2Zero As Date
        Dim dDate1Fixed As Date
        Dim dDate2Fixed As Date
        Dim nBarsAtStart As Integer
        Dim nBarsAtEnd As Integer
        Dim nBarsInWholeWeeks As Integer
        Dim nNumEndPeriods As Integer
        Dim nNumWholeWeeks As Integer
        Dim dThisPeriod As Date
        Dim dDummy As Date

        'Convert the specified dates to Exchange Time
        If dDate1 < #1/1/1900# Or dDate2 < #1/1/1900# Then
            NumTradeBarsBetween = 0
            Exit Function
        End If

        dDate1 = FixDate(dDate1)
        dDate2 = FixDate(dDate2)

        If nPeriodicity = enuPeriodicity.enuPeriodMonthly Then
            NumTradeBarsBetween = DateDiff(DateInterval.Month, dDate1, dDate2)
            Exit Function
        End If

        If nPeriodicity = enuPeriodicity.enuPeriodQuarterly Then
            NumTradeBarsBetween = DateDiff(DateInterval.Quarter, dDate1, dDate2)
            Exit Function
        End If

        If nPeriodicity = enuPeriodicity.enuPeriodYearly Then
            NumTradeBarsBetween = DateDiff(DateInterval.Year, dDate1, dDate2)
            Exit Function
        End If

        ' Only the base dates are kept; the offsets go into dDummy and are not used.
        dDate1Zero = GetDateZero(dDate1, dDummy)
        dDate2Zero = GetDateZero(dDate2, dDummy)

        'Lets round up dDate1 and dDate2
        dDate1Fixed = dDate1Zero.AddDays(7)
        If nPeriodicity = enuPeriodicity.enuPeriodDaily Then
            nNumEndPeriods = mnNumSessions
        ElseIf nPeriodicity = enuPeriodicity.enuPeriodWeekly Then
            nNumEndPeriods = 1
        Else
            ' For minute bars one week's bars are counted by walking back from the next week's
            ' base to this week's base one bar at a time.
            dDate2Fixed = dDate2Zero.AddDays(7)
            Do While dDate2Fixed.Ticks - dDate2Zero.Ticks > DATE_EPSILON.Ticks
                nNumEndPeriods = nNumEndPeriods + 1
                dDate2Fixed = MakeTradeDate(dDate2Fixed, nPeriodicity, nCompression, bIgnoreHolidays)
                dDate2Fixed = FixDate(dDate2Fixed.AddSeconds(-1))
            Loop
        End If

        If Math.Round((dDate2Zero.ToOADate - dDate1Fixed.ToOADate) / 7, 0) < 0 Then
            nNumWholeWeeks = 0
        End If

        If nNumWholeWeeks = 0 Then
            ' Walks back from dDate2, counting one bar per pass and stepping to one second before
            ' the start of the bar holding the current date, until it is no longer more than
            ' DATE_EPSILON after dDate1. The bar holding dDate2 counts, dDate1 itself does not
            ' when it starts a bar, and equal dates give 0.
            dThisPeriod = dDate2
            'Count the Bars for dDate2
            Do While dThisPeriod.Ticks - dDate1.Ticks > DATE_EPSILON.Ticks
                nBarsAtStart = nBarsAtStart + 1
                dThisPeriod = MakeTradeDate(dThisPeriod, nPeriodicity, nCompression, bIgnoreHolidays)
                dThisPeriod = FixDate(dThisPeriod.AddSeconds(-1))

            Loop
            NumTradeBarsBetween = nBarsAtStart
        Else
            dThisPeriod = dDate1Fixed
            ' Counts bars from the next week's base back to dDate1, with the same one-second step
            ' as the other walks.
            Do While dThisPeriod.Ticks - dDate1.Ticks >= -DATE_EPSILON.Ticks
                'Double check to see if this is the first bar EVER for the exchange
                'if so don't go back anymore MakeTradeDate returns 0 when you go back too far
                If dDate1 = Date.FromOADate(0) Then
                    nBarsAtStart = 0
                    Exit Do
                End If
                nBarsAtStart = nBarsAtStart + 1
                dThisPeriod = MakeTradeDate(dThisPeriod, nPeriodicity, nCompression, bIgnoreHolidays)
                dThisPeriod = dThisPeriod.AddSeconds(-1)
            Loop

            dThisPeriod = dDate2
            'Count the Bars for dDate2
            Do While dThisPeriod.Ticks - dDate2Zero.Ticks >= -DATE_EPSILON.Ticks
                nBarsAtEnd = nBarsAtEnd + 1
                dThisPeriod = MakeTradeDate(dThisPeriod, nPeriodicity, nCompression, bIgnoreHolidays)
                ' MakeTradeDate returns #12:00:00 AM#, the lowest Date value, for dates before
                ' 1900, and that is earlier than Date.FromOADate(0), so this catches a walk that
                ' ran past 1900 and takes back the bar counted for it.
                If dThisPeriod < Date.FromOADate(0) Then
                    'This is bad it did a msDate which is not valid for all dates
                    'due to the daylight savings time issues with win 9x
                    '(dDate2 - (nBarsAtEnd-1))
                    'resolves the now past bar in the past
                    nBarsAtEnd = nBarsAtEnd - 1
                    Exit Do
                End If
                dThisPeriod = dThisPeriod.AddSeconds(-1)

            Loop
            ' Start bars, end bars and one week's bar count for each whole week between the two
            ' dates are summed.
            nBarsInWholeWeeks = nBarsAtStart + nBarsAtEnd + (nNumEndPeriods * nNumWholeWeeks)
            'special case for daily which includes the bar the dDate2 lands in
            If nPeriodicity = enuPeriodicity.enuPeriodDaily Then nBarsInWholeWeeks = nBarsInWholeWeeks + 1
            NumTradeBarsBetween = nBarsInWholeWeeks

        End If

    End Function

    ''' <summary>
    ''' Adds the session's stored open offset to dDateZero; an index at or beyond NumSessions
    ''' returns the default Date instead of raising.
    ''' </summary>
    Public Function GetFirstBarOfSession(ByVal dDateZero As Date, ByVal nSessionNumber As Short) As Date

        Dim dAnswer As Date
        Dim dNothing As Date = Nothing

        If nSessionNumber >= mnNumSessions Then
            dAnswer = dNothing
        Else
            dAnswer = dDateZero.AddTicks(madSessionOpen(nSessionNumber).Ticks)
        End If

        GetFirstBarOfSession = dAnswer

    End Function

    ''' <summary>
    ''' Adds the close offset, so the result is the session close itself rather than the start of
    ''' its last bar; an out-of-range index returns the default Date.
    ''' </summary>
    Public Function GetLastBarOfSession(ByVal dDateZero As Date, ByVal nSessionNumber As Short) As Date

        Dim dAnswer As Date
        Dim dNothing As Date = Nothing

        If nSessionNumber >= mnNumSessions Then
            dAnswer = dNothing
        Else
            dAnswer = dDateZero.AddTicks(madSessionClose(nSessionNumber).Ticks)
        End If
        GetLastBarOfSession = dAnswer

    End Function

    Public Function GetTradeSessionNumber(ByVal dDiffDateZero As Date, ByVal nPeriod As enuPeriodicity, ByRef bDMH As Boolean) As Integer

        ' Intraday periodicities look up the raw sessions and all others the merged daily
        ' sessions, so a returned number indexes only the table chosen for that periodicity.
        If IsIntradayPeriodicity(nPeriod) Then
            GetTradeSessionNumber = GetTradeSessionNumberInternal(madSessionOpen, madSessionClose, mnNumSessions, dDiffDateZero, nPeriod, bDMH)
        Else
            GetTradeSessionNumber = GetTradeSessionNumberInternal(madDailySessionOpen, madDailySessionClose, mnNumDailySessions, dDiffDateZero, nPeriod, bDMH)
        End If

    End Function

    ''' <summary>
    ''' Only minute bars are handled and other periodicities raise; nSession must index the session
    ''' arrays, and the result is the start offset of the session's last bar plus dDateZero.
    ''' </summary>
    Private Function GetLastBarDate(ByVal dDateZero As Date, ByVal nSession As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

        Dim dAnswer As Date
        Dim dTmpOpen As Date
        Dim dTmpClose As Date
        Dim nNumBars As Integer
        'Get the date associated with the last bar in this session
        Select Case nPeriodicity

            Case enuPeriodicity.enuPeriodMinutes
                dTmpOpen = madSessionOpen(nSession)
                dTmpClose = madSessionClose(nSession)
                ' Dividing the Long ticks with / gives a Double, and storing it in the Integer
                ' rounds half to even. With open 09:30, close 16:00 and compression 60, 6.5 minus
                ' 1 rounds to 6, giving 15:30; the loop moves to 16:30, the first time not before
                ' the close, and the step back gives 15:30, taking FixDate as leaving these times
                ' as they are.
                nNumBars = (dTmpClose.Ticks - dTmpOpen.Ticks) / (nCompression * DATE_MINUTE.Ticks) - 1
                'the minus 1 handles the case where the first time divides evenly but is
                'not a bar because it's at the exchange close, this is only used as a starting
                'point anyways.  MakeNextTradeDate will correct if the start time is not correct
                dAnswer = FixDate(dTmpOpen.AddMinutes(nNumBars * (nCompression)))
                Do While dAnswer.Ticks - dTmpClose.Ticks < -DATE_EPSILON.Ticks
                    dAnswer = FixDate(dAnswer.AddMinutes(nCompression))
                Loop

                'Deal with the super rare case that the times really line up on the first
                'one outside the sessions times and move back
                dAnswer = dAnswer.AddMinutes(-nCompression)

                dAnswer = dAnswer.AddTicks(dDateZero.Ticks)

            Case Else
                Err.Raise(vbObjectError + 1000, "CTradePeriod.GetLastBarDate", "Invalid PC: " & nPeriodicity & "/" & nCompression)
        End Select

        GetLastBarDate = dAnswer

    End Function

    ''' <summary>
    ''' Returns the start of the minute bar containing the offset. With open 09:30, offset 10:45 and
    ''' compression 30, 75 / 30 = 2.5 rounds to 2, the first candidate is 10:00, the loop reaches
    ''' 11:00, and since that differs from 10:45 the step back gives 10:30.
    ''' </summary>
    Private Function GetMostRecentBarDate(ByVal dDiffDateZero As Date, ByVal dDateZero As Date, ByVal nSession As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Dim dAnswer As Date
        Dim dTmpOpen As Date
        Dim dTmpClose As Date
        Dim nNumBars As Integer
        'Get the date associated with the last bar in this session
        Select Case nPeriodicity

            Case enuPeriodicity.enuPeriodMinutes
                dTmpOpen = madSessionOpen(nSession)
                nNumBars = (dDiffDateZero.Ticks - dTmpOpen.Ticks) / (nCompression * DATE_MINUTE.Ticks)
                'the minus 1 handles the case where the first time divides evenly but is
                'not a bar because it's at the exchange close, this is only used as a starting
                'point anyways.  MakeNextTradeDate will correct if the start time is not correct
                dTmpClose = FixDate(dTmpOpen.AddMinutes((nNumBars - 1) * (nCompression)))
                Do While dTmpClose.Ticks - dDiffDateZero.Ticks < -DATE_EPSILON.Ticks
                    dTmpClose = FixDate(dTmpClose.AddMinutes(nCompression))
                Loop

                ' A candidate equal to the offset to the second is the bar start itself and is
                ' kept; otherwise the loop overshot and one compression is taken back.
                If DateDiff(DateInterval.Second, dTmpClose, dDiffDateZero) <> 0 Then
                    dTmpClose = dTmpClose.AddMinutes(-nCompression)
                End If

                dAnswer = dTmpClose.AddTicks(dDateZero.Ticks)

            Case Else
                Err.Raise(vbObjectError + 1000, "CTradePeriod.GetMostRecentBarDate", "Invalid PC: " & nPeriodicity & "/" & nCompression)
        End Select

        GetMostRecentBarDate = dAnswer

    End Function

    ''' <summary>
    ''' The intraday or daily table is chosen by periodicity; an index outside that table returns
    ''' the week base itself instead of raising.
    ''' </summary>
    Public Function SessionOpenDate(ByVal dWeekDate As Date, ByVal nSession As Integer, ByVal nPeriod As enuPeriodicity) As Date

        Dim dAnswer As Date
        Dim dDateZero As Date
        Dim dDateDiffZero As Date

        dDateZero = GetDateZero(dWeekDate, dDateDiffZero)

        If nSession < 0 Or nSession >= IIf(IsIntradayPeriodicity(nPeriod), mnNumSessions, mnNumDailySessions) Then
            dAnswer = dDateZero
        Else
            If IsIntradayPeriodicity(nPeriod) Then
                dAnswer = dDateZero.AddTicks(madSessionOpen(nSession).Ticks)
            Else
                dAnswer = dDateZero.AddTicks(madDailySessionOpen(nSession).Ticks)
            End If
        End If

        SessionOpenDate = dAnswer

    End Function

    Public Function SessionCloseDate(ByVal dWeekDate As Date, ByVal nSession As Integer, ByVal nPeriod As enuPeriodicity) As Date

        Dim dAnswer As Date
        Dim dDateZero As Date
        Dim dDateDiffZero As Date

        dDateZero = GetDateZero(dWeekDate, dDateDiffZero)

        If nSession < 0 Or nSession >= IIf(IsIntradayPeriodicity(nPeriod), mnNumSessions, mnNumDailySessions) Then
            dAnswer = dDateZero
        Else
            If IsIntradayPeriodicity(nPeriod) Then
                dAnswer = dDateZero.AddTicks(madSessionClose(nSession).Ticks)
            Else
                dAnswer = dDateZero.AddTicks(madDailySessionClose(nSession).Ticks)
            End If
        End If

        SessionCloseDate = dAnswer

    End Function

    ''' <summary>
    ''' Returns the open of the session holding dDate; before 1900, or with an empty table for the
    ''' periodicity, it returns #12:00:00 AM#.
    ''' </summary>
    Public Function MakeOpenDate(ByVal dDate As Date, ByVal nPeriod As enuPeriodicity) As Date

        Dim dAnswer As Date
        Dim dDateZero As Date
        Dim dDateDiffZero As Date
        Dim nSession As Integer
        Dim bIsDataMatchHour As Boolean

        If dDate < #1/1/1900# OrElse IIf(IsIntradayPeriodicity(nPeriod), mnNumSessions < 1, mnNumDailySessions < 1) Then
            MakeOpenDate = #12:00:00 AM#
            Exit Function
        End If

        dDateZero = GetDateZero(dDate, dDateDiffZero)

        nSession = GetTradeSessionNumber(dDateDiffZero, nPeriod, bIsDataMatchHour)

        ' Before the week's first open, dDate becomes one second before the next week's base, and
        ' session 0 is taken from the week base SessionOpenDate derives from that date.
        If nSession < 0 Then
            nSession = 0
            dDate = dDateZero.AddDays(7).AddSeconds(-1)
        End If

        dAnswer = SessionOpenDate(dDate, nSession, nPeriod)

        MakeOpenDate = dAnswer

    End Function

    Public Function MakeCloseDate(ByVal dDate As Date, ByVal nPeriod As enuPeriodicity) As Date

        Dim dAnswer As Date
        Dim dDateZero As Date
        Dim dDateDiffZero As Date
        Dim nSession As Integer
        Dim bIsDataMatchHour As Boolean

        If dDate < #1/1/1900# OrElse IIf(IsIntradayPeriodicity(nPeriod), mnNumSessions < 1, mnNumDailySessions < 1) Then
            MakeCloseDate = #12:00:00 AM#
            Exit Function
        End If

        dDateZero = GetDateZero(dDate, dDateDiffZero)

        nSession = GetTradeSessionNumber(dDateDiffZero, nPeriod, bIsDataMatchHour)

        ' Before the week's first open the answer is the previous week's last session, so dDate
        ' becomes one second after the base seven days back.
        If nSession < 0 Then
            nSession = IIf(IsIntradayPeriodicity(nPeriod), mnNumSessions - 1, mnNumDailySessions - 1)
            dDate = dDateZero.AddDays(-7).AddSeconds(1)
        End If

        dAnswer = SessionCloseDate(dDate, nSession, nPeriod)

        MakeCloseDate = dAnswer

    End Function

    ''' <summary>
    ''' The date passes through FixDate and is tested against each range inclusively at both ends;
    ''' the first match returns True, so overlapping or duplicate ranges do not change the result.
    ''' </summary>
    Public Function IsHoliday(ByVal dDate As Date) As Boolean

        Dim i As Integer

        'Convert the specified date to Exchange Time
        dDate = FixDate(dDate)

        For i = 0 To mnNumHolidays - 1
            If dDate >= madHolidayStart(i) And dDate <= madHolidayEnd(i) Then
                IsHoliday = True
                Exit Function
            End If
        Next

        IsHoliday = False

    End Function

    ''' <summary>
    ''' Compares the daylight state of the system zone and the exchange zone at dDate: when only the
    ''' exchange zone is in daylight time its DaylightBias in minutes is added, when only the system
    ''' zone is its bias is subtracted, and otherwise the date is unchanged.
    ''' </summary>
    Public Function FixDateDST(ByVal dDate As Date) As Date

        Dim bLocalDST As Boolean
        Dim bBarDST As Boolean

        bLocalDST = goSystemTimeZone.DateInDaylightRange(dDate)
        bBarDST = moTimeZone.DateInDaylightRange(dDate)

        If bBarDST And Not bLocalDST Then
            FixDateDST = dDate.AddMinutes(moTimeZone.DaylightBias)
        ElseIf bLocalDST And Not bBarDST Then
            FixDateDST = dDate.AddMinutes(-goSystemTimeZone.DaylightBias)
        Else
            FixDateDST = dDate
        End If

    End Function

    ''' <summary>
    ''' Applies the opposite shifts to FixDateDST, choosing the case from the daylight state at the
    ''' date it receives.
    ''' </summary>
    Public Function UnfixDateDST(ByVal dDate As Date) As Date

        Dim bLocalDST As Boolean
        Dim bBarDST As Boolean

        bLocalDST = goSystemTimeZone.DateInDaylightRange(dDate)
        bBarDST = moTimeZone.DateInDaylightRange(dDate)

        If bBarDST And Not bLocalDST Then
            UnfixDateDST = dDate.AddMinutes(-moTimeZone.DaylightBias)
        ElseIf bLocalDST And Not bBarDST Then
            UnfixDateDST = dDate.AddMinutes(goSystemTimeZone.DaylightBias)
        Else
            UnfixDateDST = dDate
        End If

    End Function

    ''' <summary>
    ''' Returns 3 when there are no sessions, 1 when a session opens after it closes, 2 when an open
    ''' or close lies strictly inside another session, and 0, the function's default, when all
    ''' checks pass. Shared boundaries, such as one session closing at 12:00 and the next opening at
    ''' 12:00, and identical sessions pass because the comparisons are strict.
    ''' </summary>
    Public Function Validate() As Short

        Dim i, j As Integer

        If mnNumSessions <= 0 Then
            Validate = 3
            Exit Function
        End If

        If madSessionOpen.Length <> mnNumSessions Then
            'Session array must not be redimmed, because deep inside the call chain
            'other arrays have already been derived from it,
            'so fix it if it is not correct by copying values to a correct array
            ReDim Preserve madSessionOpen(0 To mnNumSessions - 1)
            ReDim Preserve madSessionClose(0 To mnNumSessions - 1)
        End If

        'Is Open session before Close session?
        'Do Sessions Overlap?
        For i = 0 To mnNumSessions - 1
            If madSessionOpen(i).CompareTo(madSessionClose(i)) > 0 Then
                Validate = 1
                Exit Function
            End If
            ' Sessions 09:00-12:00 and 11:00-13:00 return 2, because 11:00 lies strictly inside
            ' the first session.
            For j = 0 To mnNumSessions - 1
                If i <> j Then
                    'Are Start times between any other sessions?
                    If madSessionOpen(i).CompareTo(madSessionOpen(j)) > 0 And _
                       madSessionOpen(i).CompareTo(madSessionClose(j)) < 0 Then
                        Validate = 2
                        Exit Function
                    End If
                    'Are End times between any other sessions?
                    If madSessionClose(i).CompareTo(madSessionOpen(j)) > 0 And _
                       madSessionClose(i).CompareTo(madSessionClose(j)) < 0 Then
                        Validate = 2
                        Exit Function
                    End If
                End If
            Next j
        Next i

    End Function


    ''' <summary>
    ''' Returns the last session whose open is at or before dDiffDateZero, or -1 before the first
    ''' open, and sets bDMH when the offset is before that session's close. With opens 09:00 and
    ''' 13:00 and closes 12:00 and 17:00, offset 12:30 returns 0 with False, 14:00 returns 1 with
    ''' True, and 08:00 returns -1 with False. The opens must ascend and the array must not be
    ''' empty, since index 0 is read first.
    ''' </summary>
    Private Function GetTradeSessionNumberInternal(ByRef adSessionOpen() As Date, ByRef adSessionClose() As Date, _
                                                   ByVal nNumSessions As Integer, ByVal dDiffDateZero As Date, _
                                                   ByVal nPeriod As enuPeriodicity, ByRef bDMH As Boolean) As Integer

        Dim nReturn As Integer
        Dim nSession As Integer
        Dim bFoundStart As Boolean
        Dim dSessionOpen As Date

        'This is a function dealing mostly with the date path, we are only interested in the
        'day and the time, saying that specifically clears up any confusion on the day
        'and reduces error
        dSessionOpen = adSessionOpen(0)
        For nSession = 0 To nNumSessions - 1
            dSessionOpen = adSessionOpen(nSession)
            ' An offset equal to an open returns that session at once with bDMH True; bFoundStart
            ' stops later matches once the gap holding the offset has been found.
            If dDiffDateZero = dSessionOpen And Not bFoundStart Then
                'dDiffDateZero in in the open/closed, the last session that starts <= DateDiff0
                bDMH = True
                GetTradeSessionNumberInternal = nSession
                Exit Function
            End If
            If dDiffDateZero < dSessionOpen And Not bFoundStart Then
                'in between the last two sessions, or prior to the first one
                'need to return the lower of the two
                'nSession might be 0 already, it is an edge case, but a valid one
                nReturn = nSession - 1
                bFoundStart = True
            End If
            ' Until a later open is found, each passed open sets the answer to the last session,
            ' which covers offsets after all opens.
            If dDiffDateZero > dSessionOpen Then
                'dDiffDateZero comes in normally, it is nice and easy,
                'just take the max and move to it
                nReturn = nNumSessions - 1
            End If
        Next nSession

        ' A valid answer with the offset at or after its close means a gap between sessions; -1
        ' always leaves bDMH False.
        If nReturn >= 0 Then
            If dDiffDateZero >= adSessionClose(nReturn) Then
                'dDiffDateZero is between two sessions, nReturn is set up correctly
                bDMH = False
            Else
                'dDiffDateZero is in the open/closed of a particular session, but isn't its start
                bDMH = True
            End If
        Else
            'Difference between Bar DateZero and bar is < first session so don't return session -1
            bDMH = False
        End If
        GetTradeSessionNumberInternal = nReturn
    End Function

    ''' <summary>
    ''' Integer division maps months 1-3 to 1, 4-6 to 2 and so on; May gives (5 - 1) \ 3 + 1 = 2.
    ''' </summary>
    Private Function Quarter(ByVal dDate As Date) As Integer

        Return ((dDate.Month - 1) \ 3) + 1

    End Function

End Class
