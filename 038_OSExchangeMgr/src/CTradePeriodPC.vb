' Maps bar dates to stable integer bar numbers (TBOs) for one trade period at one periodicity and
' compression, and answers session, holiday, time zone and bar-boundary questions by delegating to
' the shared CTradePeriod. Bar dates are cached in an ascending array, DST-fixed, and filled
' lazily: the first conversion calls CalculateTBOInitial, and later requests outside the cached
' range grow it forward or backward through CalculateTBO. Each date's TBO is its array index plus
' mlFirstTBO, and backward growth lowers mlFirstTBO by the number of bars added, so TBOs already
' handed out stay valid. Most public conversions first compare against mdMinDate/mdMaxDate from
' UpdateDateBounds, and Reset or Refresh rebuild the cache from scratch.
Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports EldeLin

Partial Friend Class CTradePeriodPC
    Inherits CTradePeriodPCBase
    Implements INSTradePeriodPC

    ''' <summary>
    ''' Calendar, session, holiday and DST source; nearly every member dereferences it, so it must
    ''' be set before any conversion runs.
    ''' </summary>
    Private moTradePeriod As CTradePeriod
    ''' <summary>
    ''' Number of filled entries in madDate; after each growth step the array is trimmed so its
    ''' length matches this count.
    ''' </summary>
    Private mlCount As Integer
    ''' <summary>
    ''' Ascending, DST-fixed bar dates; the entry at index i has TBO mlFirstTBO + i.
    ''' </summary>
    Private madDate() As Date
    ''' <summary>
    ''' False until the first conversion fills the cache through CalculateTBOInitial; Reset clears
    ''' it so the next conversion refills.
    ''' </summary>
    Private mbTBOInitialized As Boolean

    ''' <summary>
    ''' Trade-period-side (not DST-fixed) dates of the earliest and latest bars generated;
    ''' CalculateTBO updates them and they anchor the next backward or forward growth.
    ''' </summary>
    Private mdStartDate As Date = Nothing
    Private mdEndDate As Date = Nothing
    ''' <summary>
    ''' TBO of madDate(0); it starts at the base value and only drops, by the count of bars
    ''' prepended in CalculateTBOBackward.
    ''' </summary>
    Private mlFirstTBO As Integer = 500000
    ''' <summary>
    ''' Index found by the cached-range branch of ConvertDateToTBO; the next call first tries the
    ''' slot right after it.
    ''' </summary>
    Private mlLastIndex As Integer = 0

    ''' <summary>
    ''' Allowed date range; mdMaxDate is recomputed on each UpdateDateBounds call, mdMinDate only
    ''' when it is Nothing or not below mdMaxDate.
    ''' </summary>
    Private mdMinDate As Date = Nothing
    Private mdMaxDate As Date = Nothing

    ''' <summary>
    ''' Zero means not yet computed; NumBarsPerYear fills it on first read.
    ''' </summary>
    Private mlNumBarsPerYear As Integer

    ''' <summary>
    ''' Rebuilds the cache for the current trade period and settings, then clears the fill state so
    ''' the next conversion starts a fresh fill.
    ''' </summary>
    Friend Overrides Sub Reset()
        ' Refresh runs Initialize first, which re-sizes madDate and notifies clients; the flags
        ' below are cleared only afterwards.
        Me.Refresh(moTradePeriod)

        mbTBOInitialized = False

        mlLastIndex = 0
        mdStartDate = Nothing
        mdEndDate = Nothing
        mdMinDate = Nothing
        mdMaxDate = Nothing

        ' Restores the starting TBO so a refilled cache numbers bars from the same base again.
        mlFirstTBO = 500000

    End Sub

    ''' <summary>
    ''' Returns the TBO of the bar that contains dDate (the last cached date at or before it), or -1
    ''' when the date lies before the allowed range or no such bar can be found.
    ''' </summary>
    Private Function INSTradePeriodPC_ConvertDateToTBO(ByVal dDate As Date) As Integer Implements INSTradePeriodPC.ConvertDateToTBO
        Dim lIndex As Integer

        ' Dates below the allowed minimum are rejected without touching the cache.
        If dDate < mdMinDate Then
            Return -1
        End If

        ' Cache not filled yet: CreateOffsetFromDate fills it and returns an index rather than a
        ' TBO.
        If mbTBOInitialized = False Then
            lIndex = Me.CreateOffsetFromDate(dDate)
        Else
            ' Outside the cached span: CreateOffsetFromDate grows the array toward the date before
            ' searching.
            If dDate < madDate(0) Or dDate > madDate(mlCount - 1) Then
                lIndex = Me.CreateOffsetFromDate(dDate)
            Else
                'Using some date caching we have a high hit ratio on the next tbo value.
                'that saves us calling BinarySearchDates when the TTBO list is large.
                SyncLock Me
                    ' The fast path needs two entries after mlLastIndex so madDate(mlLastIndex +
                    ' 2) exists as the upper bound.
                    If mlLastIndex + 2 < mlCount Then
                        ' Sequential callers usually ask for the next bar: if the last call landed
                        ' on index 40 and dDate falls in [madDate(41), madDate(42)), index 41 is
                        ' returned without a search.
                        If dDate >= madDate(mlLastIndex + 1) And dDate < madDate(mlLastIndex + 2) Then
                            lIndex = mlLastIndex + 1
                        Else
                            ' Floor search: returns the index of the last date not after dDate;
                            ' the range check above keeps it at 0 or more.
                            lIndex = Me.BinarySearchDate(madDate, mlCount, dDate, False)
                        End If
                    Else
                        lIndex = Me.BinarySearchDate(madDate, mlCount, dDate, False)
                    End If
                    ' The lock serialises reading and updating this shared cursor between threads.
                    mlLastIndex = lIndex
                End SyncLock
            End If
        End If
        ' A negative index from either path becomes -1, which callers treat as failure through
        ' their "<= 0" checks.
        If lIndex < 0 Then Return -1

        ' Example: index 3 with mlFirstTBO 500000 gives 500003; after 200 bars are prepended
        ' mlFirstTBO is 499800 and the same date sits at index 203, still 500003.
        Return lIndex + mlFirstTBO
    End Function

    ''' <summary>
    ''' Returns the bar date for a TBO, reading the cache directly when the TBO is inside it and
    ''' growing the cache otherwise.
    ''' </summary>
    Private Function INSTradePeriodPC_ConvertTBOToDate(ByVal lTBO As Integer) As DateTime Implements INSTradePeriodPC.ConvertTBOToDate
        Dim lTempTBO As Integer

        ' Zero or negative TBOs, including the -1 failure value from ConvertDateToTBO, yield
        ' Nothing, the default Date.
        If lTBO <= 0 Then Return Nothing
        lTempTBO = lTBO - mlFirstTBO
        ' Any TBO outside the filled span, or an unfilled cache, goes through
        ' CreateDateFromOffset, which fills or extends the array before reading.
        If lTempTBO >= mlCount Or lTempTBO < 0 Or mbTBOInitialized = False Then
            'Data wasn't "filled" to the date provided.  Need to fill to
            'keep TBOs up to date.  I don't think the TTBO will be changing
            'after charts are send to client, but if client is editing a tgroup,
            'the TTBO can be changed.  This also is a safety check to keep data integrity.
            Return Me.CreateDateFromOffset(lTBO)
        Else
            ' Direct hit: the cached DST-fixed bar date.
            Return madDate(lTempTBO)
        End If
    End Function

    ''' <summary>
    ''' Returns the bar date lNumBars bars after the bar containing dDate; negative counts move
    ''' backward, and Nothing is returned when the date cannot be converted.
    ''' </summary>
    Private Function INSTradePeriodPC_DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date Implements INSTradePeriodPC.DateBarsAfter
        Dim lTBO As Integer

        If dDate < mdMinDate Then
            Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_DateBarsAfter", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & mnPeriodicity & "/" & mnCompression & ": Invalid date: " & Format(dDate))
        End If

        ' A zero count returns the caller's date unchanged, not snapped to a bar date.
        If lNumBars = 0 Then
            INSTradePeriodPC_DateBarsAfter = dDate
            Exit Function
        Else
            lTBO = INSTradePeriodPC_ConvertDateToTBO(dDate)
            If lTBO <= 0 Then Return Nothing
            ' Example: dDate inside bar 500010 with lNumBars -3 returns the date of bar 500007,
            ' extending the cache if that TBO is not yet filled.
            INSTradePeriodPC_DateBarsAfter = INSTradePeriodPC_ConvertTBOToDate(lTBO + lNumBars)
        End If
    End Function

    ''' <summary>
    ''' The result is the bar before the bar containing dDate, not the bar containing it.
    ''' </summary>
    Private Function INSTradePeriodPC_PrevTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.PrevTradeDate
        'Return the previous trade date before the requested date...

        If dDate < mdMinDate Then
            Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_PrevTradeDate", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & mnPeriodicity & "/" & mnCompression & ": Invalid date: " & Format(dDate))
        End If

        ' Same range check as DateBarsAfter, raised here so the error names this member.
        Return Me.INSTradePeriodPC_DateBarsAfter(dDate, -1)
    End Function

    ''' <summary>
    ''' The result is the bar after the bar containing dDate.
    ''' </summary>
    Private Function INSTradePeriodPC_NextTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.NextTradeDate
        'Return the next trade date after the requested date...

        If dDate < mdMinDate Then
            Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_NextTradeDate", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & mnPeriodicity & "/" & mnCompression & ": Invalid date: " & Format(dDate))
        End If

        ' Same range check as DateBarsAfter, raised here so the error names this member.
        Return Me.INSTradePeriodPC_DateBarsAfter(dDate, 1)
    End Function

    ''' <summary>
    ''' Counts bars as the difference of the two dates' TBOs; the result is negative when dDate2 is
    ''' earlier than dDate1.
    ''' </summary>
    Private Function INSTradePeriodPC_NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer Implements INSTradePeriodPC.NumTradeBarsBetween
        Dim lTBO1 As Integer

        If dDate1 < mdMinDate Or dDate2 < mdMinDate Then
            Err.Raise(vbObjectError + 1002, "INSTradePeriodPC_NumTradeBarsBetween", "Invalid dates: " & VB.Format(dDate1) & ", " & VB.Format(dDate2))
        End If

        'Modified to allow for non-mktmonthly periodicities.
        lTBO1 = Me.INSTradePeriodPC_ConvertDateToTBO(dDate1)

        ' Example: dates in bars 500010 and 500015 give 5; reversed they give -5.
        INSTradePeriodPC_NumTradeBarsBetween = Me.INSTradePeriodPC_ConvertDateToTBO(dDate2) - lTBO1
    End Function

    ''' <summary>
    ''' Stores the trade period and bar settings, sizes the date array for the periodicity and
    ''' recomputes bounds; it does not fill any dates, that happens on first conversion.
    ''' </summary>
    Friend Overrides Sub Initialize(ByVal oTradePeriod As CTradePeriod, _
        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
        ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short)

        moTradePeriod = oTradePeriod
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        mnBasePeriodicity = nBasePeriodicity
        mnBaseCompression = nBaseCompression

        ' Uncompressed periods use fixed starting sizes; compressed ones size the array from the
        ' time elapsed since the fixed base date, which CalculateTBOInitial fills forward from.
        Select Case nPeriodicity
            Case enuPeriodicity.enuPeriodMinutes
                mlCount = 350
            Case enuPeriodicity.enuPeriodDaily
                If nCompression <> 1 Then
                    ' Example: with 7000 days elapsed and compression 2, 7000 / 7 / 2 = 500, plus
                    ' 50 gives 550 slots; the division by 7 counts weeks here, as in the weekly
                    ' case.
                    mlCount = CInt(MyNow.Subtract(#10/23/1989#).TotalDays / 7 / Compression) + 50
                Else
                    mlCount = 510
                End If
            Case enuPeriodicity.enuPeriodWeekly
                If nCompression <> 1 Then
                    'TT drops to 12000 TBOs when it does some operations resulting in
                    '  several GOLD tgroups to error.  This should have fixed it.
                    mlCount = CInt(MyNow.Subtract(#10/23/1989#).TotalDays / 7 / Compression) + 50
                Else
                    mlCount = 110
                End If
            Case enuPeriodicity.enuPeriodMonthly
                If nCompression <> 1 Then
                    ' Monthly, quarterly and yearly use 31, 93 and 360 days per unit, each with
                    ' its own margin added on top.
                    mlCount = CInt(MyNow.Subtract(#10/23/1989#).TotalDays / 31 / Compression) + 25
                Else
                    mlCount = 32
                End If
            Case enuPeriodicity.enuPeriodQuarterly
                If nCompression <> 1 Then
                    mlCount = CInt(MyNow.Subtract(#10/23/1989#).TotalDays / 93 / Compression) + 25
                Else
                    mlCount = 8
                End If
            Case enuPeriodicity.enuPeriodYearly
                If nCompression <> 1 Then
                    mlCount = CInt(MyNow.Subtract(#10/23/1989#).TotalDays / 360 / Compression) + 10
                Else
                    mlCount = 2
                End If
            Case Else
                ' Any other periodicity raises before the array is sized, leaving the previous
                ' array in place.
                Err.Raise(vbObjectError + 1000, "CTradePeriodPC.Initialize", "Invalid PC: " & nPeriodicity & "/" & nCompression)
        End Select

        ' ReDim without Preserve discards all cached dates; mbTBOInitialized is left as it was,
        ' and Reset clears it after this call.
        ReDim madDate(mlCount - 1)
        Call UpdateDateBounds()

        ' Registered clients learn that the object changed only after size and bounds are set.
        Call NotifyClients(OSUtility.ITradePeriodNotify.enuTradePeriodChangedType.enuTradePeriod_ObjectChanged)

    End Sub

    ''' <summary>
    ''' Swaps in a new trade period and reruns Initialize with the stored settings, so bounds and
    ''' array size follow the new calendar.
    ''' </summary>
    Friend Overrides Sub Refresh(ByVal oTradePeriod As CTradePeriod)
        moTradePeriod = oTradePeriod
        Call Initialize(moTradePeriod, mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression)
    End Sub

    ''' <summary>
    ''' Clients are notified before the state is cleared, so they still see this object's
    ''' periodicity and compression; afterwards any conversion would need Initialize again.
    ''' </summary>
    Friend Overrides Sub Terminate()
        Call NotifyClients(OSUtility.ITradePeriodNotify.enuTradePeriodChangedType.enuTradePeriod_ObjectUsage)

        mlCount = 0
        ReDim madDate(0)
        mbTBOInitialized = False
        moTradePeriod = Nothing
    End Sub

    ''' <summary>
    ''' Terminate plus dropping the notification list and the reference count held by the base
    ''' class.
    ''' </summary>
    Friend Overrides Sub Destroy()
        Call Terminate()

        mcolNotify = Nothing
        mlRefCount = 0

    End Sub

    ''' <summary>
    ''' Sends one change message to every registered client, skipping empty entries in the
    ''' collection.
    ''' </summary>
    Friend Sub NotifyClients(ByVal nMessage As OSUtility.ITradePeriodNotify.enuTradePeriodChangedType)
        Dim oNotify As OSUtility.ITradePeriodNotify

        For Each oNotify In mcolNotify
            If oNotify IsNot Nothing Then
                Call oNotify.NotifyChange(Me, nMessage, Me.mnPeriodicity, Me.mnCompression)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Snaps a date to the start of its bar through a TBO round trip; dates before the range or
    ''' unconvertible give Nothing.
    ''' </summary>
    Private Function INSTradePeriodPC_MakeTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeTradeDate
        Dim lTBO As Integer

        lTBO = Me.INSTradePeriodPC_ConvertDateToTBO(dDate)
        If lTBO <= 0 Then Return Nothing
        Return Me.INSTradePeriodPC_ConvertTBOToDate(lTBO)
    End Function

    ''' <summary>
    ''' Asks the trade period for the close of the period containing dDate; the date is un-DST-fixed
    ''' before the call and fixed again after, since the trade period works on unfixed dates.
    ''' </summary>
    Private Function INSTradePeriodPC_MakeCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeCloseDate
        Dim dTempDate As Date

        If dDate < #1/2/1970# Then
            Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_MakeCloseDate", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & mnPeriodicity & "/" & mnCompression & ": Invalid date: " & Format(dDate))
        End If

        ' Removes the DST adjustment so the trade period sees its own clock.
        dTempDate = moTradePeriod.UnfixDateDST(dDate)

        INSTradePeriodPC_MakeCloseDate = moTradePeriod.FixDateDST(moTradePeriod.MakeCloseDate(dTempDate, mnPeriodicity))
    End Function

    ''' <summary>
    ''' Same DST round trip as MakeCloseDate, returning the period's opening date instead.
    ''' </summary>
    Private Function INSTradePeriodPC_MakeOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeOpenDate
        Dim dTempDate As Date

        If dDate < #1/2/1970# Then
            Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_MakeOpenDate", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & mnPeriodicity & "/" & mnCompression & ": Invalid date: " & Format(dDate))
        End If

        dTempDate = moTradePeriod.UnfixDateDST(dDate)

        INSTradePeriodPC_MakeOpenDate = moTradePeriod.FixDateDST(moTradePeriod.MakeOpenDate(dTempDate, mnPeriodicity))
    End Function

    ''' <summary>
    ''' The bar open is simply the cached bar date containing dDate.
    ''' </summary>
    Private Function INSTradePeriodPC_MakeBarOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarOpenDate
        Return Me.INSTradePeriodPC_MakeTradeDate(dDate)
    End Function

    ''' <summary>
    ''' Intraday bars close one second before the next bar opens; other periods use the trade
    ''' period's close date.
    ''' </summary>
    Private Function INSTradePeriodPC_MakeBarCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarCloseDate
        If IsIntradayPeriodicity(mnPeriodicity) Then
            ' Example: a 5-minute bar starting at 09:30:00 gives 5 * 60 - 1 = 299 seconds later,
            ' 09:34:59.
            Return Me.INSTradePeriodPC_MakeTradeDate(dDate).AddSeconds(mnCompression * 60 - 1)
        Else
            Return Me.INSTradePeriodPC_MakeCloseDate(dDate)
        End If
    End Function

    ''' <summary>
    ''' True when dDate falls in a trade session in the right time mode and, unless holidays are
    ''' ignored, that session's opening moment is not a holiday.
    ''' </summary>
    Private Function INSTradePeriodPC_InSession(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.InSession
        'Note: This function only does an opening session check, it doesn't
        '  do a session close check, since it returns the 1st session that matches
        '  the date check.  It was recoded to do opening/closing times on 8/15/97.
        Dim dTempDate, dDateZero As Date
        Dim lSessionNumber As Integer
        Dim bCorrectTimeMode As Boolean
        Dim dDTVal As Date

        If dDate < #1/2/1970# Then
            Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_InSession", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & mnPeriodicity & "/" & mnCompression & ": Invalid date: " & Format(dDate))
        End If

        ' Session lookups run on the unfixed clock, as in MakeOpenDate.
        dDate = moTradePeriod.UnfixDateDST(dDate)

        ' The returned value is used below as the base to which the session open time is added;
        ' the second argument receives the value passed to the session lookup.
        dTempDate = GetDateZero(dDate, dDateZero)
        lSessionNumber = moTradePeriod.GetTradeSessionNumber(dDateZero, mnPeriodicity, bCorrectTimeMode)

        ' A negative session number or a wrong time mode means the date is not in any session.
        If lSessionNumber < 0 Or bCorrectTimeMode = False Then
            Return False
        End If

        ' With holidays ignored, being inside a session is enough.
        If mbIgnoreHolidays Then
            Return True
        End If

        ' The holiday test uses the session's opening moment on that day rather than dDate itself.
        dDTVal = dTempDate.AddTicks(moTradePeriod.SessionOpen(lSessionNumber).Ticks)

        Return moTradePeriod.IsHoliday(dDTVal) = False

    End Function

    ''' <summary>
    ''' Converts an exchange-time date to the system time zone; bUseDST is passed straight to the
    ''' time zone conversion.
    ''' </summary>
    Private Function INSTradePeriodPC_DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZExchangeToLocal
        If dDate < #1/1/1900# Then
            Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_DateTZExchangeToLocal", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & mnPeriodicity & "/" & mnCompression & ": Invalid date: " & Format(dDate))
        End If
        Return moTradePeriod.TimeZone.ConvertDateTo(dDate, goSystemTimeZone, bUseDST)
    End Function

    ''' <summary>
    ''' Reverse of DateTZExchangeToLocal: system time zone to the exchange's.
    ''' </summary>
    Private Function INSTradePeriodPC_DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZLocalToExchange
        If dDate < #1/1/1900# Then
            Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_DateTZLocalToExchange", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & mnPeriodicity & "/" & mnCompression & ": Invalid date: " & Format(dDate))
        End If
        Return goSystemTimeZone.ConvertDateTo(dDate, moTradePeriod.TimeZone, bUseDST)
    End Function

    ''' <summary>
    ''' Asks the exchange time zone whether dDate falls inside its daylight range.
    ''' </summary>
    Private Function INSTradePeriodPC_IsDuringDST(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsDuringDST
        If dDate < #1/1/1900# Then
            Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_IsDuringDST", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & mnPeriodicity & "/" & mnCompression & ": Invalid date: " & Format(dDate))
        End If
        Return moTradePeriod.TimeZone.DateInDaylightRange(dDate)
    End Function

    ''' <summary>
    ''' Returns True with the matching bar date and its TBO when dDate is a valid bar date, or False
    ''' with TBO -1 and an empty date; dValidDate and lTBO are written even on some early successes.
    ''' </summary>
    Private Function INSTradePeriodPC_ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean Implements INSTradePeriodPC.ValidateDate
        'Check if the date is a valid trade date for the trade period,
        '  and (if not) return the next valid trade date.
        Dim lTempTBO As Integer
        Dim dTempDate As Date = Nothing
        Dim bInSession As Boolean = Nothing
        Dim dSessionDate As Date
        Dim lMinutes As Integer
        Dim lNumBars As Integer
        Dim dSearchDate As Date
        ' Static, so it keeps its value between calls on the same instance and lets in-order
        ' validation walk the cache one slot at a time.
        Static lLastCheckIndex As Integer

        If dDate < #1/1/1970# Then
            Return False
        End If

        If dDate < mdMinDate Then
            Return False
        End If

        ' Example: the last check was index 40 and dDate equals madDate(41) exactly; the method
        ' returns TBO mlFirstTBO + 41 and moves the cursor to 41 with no conversion or search.
        If lLastCheckIndex + 1 < mlCount AndAlso dDate = madDate(lLastCheckIndex + 1) Then
            dValidDate = madDate(lLastCheckIndex + 1)
            lTBO = mlFirstTBO + lLastCheckIndex + 1
            lLastCheckIndex += 1
            Return True
        End If

        ' Slow path: TBO of the bar containing dDate, which may grow the cache.
        lTBO = Me.INSTradePeriodPC_ConvertDateToTBO(dDate)
        If lTBO <= 0 Then Return False
        ' mlLastIndex is updated only by the cached-range branch of ConvertDateToTBO; after a
        ' growth path it keeps an older value, and then the next fast-path test simply misses.
        lLastCheckIndex = mlLastIndex
        dValidDate = Me.INSTradePeriodPC_ConvertTBOToDate(lTBO)

        'If this is a non-intraday period and ignore holidays is not set,
        'there's no need to check if the date passed in is inside the
        'sessions for the day if all sessions occur on a day.  In that case
        'the non-intraday date won't necessarily have a time corresponding
        'to a market hours start or end, so we should just return the date.
        'The daily date is adjusted for the start of the financial day elsewhere.
        If dDate.Ticks - dValidDate.Ticks < DATE_SECOND.Ticks Or _
            (mnPeriodicity <> enuPeriodicity.enuPeriodMinutes And mnPeriodicity <> enuPeriodicity.enuPeriodDaily) Then
            ' dValidDate is the bar start at or before dDate, so a gap under one second means
            ' dDate is the bar date itself; weekly and longer periods accept the bar date with no
            ' session test.
            Return True
        End If

        ' With all sessions set, the caller's own date is returned as valid, not the snapped bar
        ' date, while lTBO stays the bar's TBO.
        If moTradePeriod.AllSessions Then
            dValidDate = dDate
            Return True
        End If

        ' With an offset the bar grid is shifted, so the session normalisation below is skipped
        ' and the bar date itself is searched.
        If mnOffset <> 0 Then
            dSearchDate = dValidDate
        Else
            Select Case mnPeriodicity
                Case enuPeriodicity.enuPeriodMinutes
                    ' Outside any session the date is rejected outright for minute bars.
                    If InSessionInternal(dDate) = False Then lTBO = -1 : dValidDate = Nothing : Return False
                    'Normalize date so that it matches up with a bar date
                    dSessionDate = dDate.Date.Add(dValidDate.TimeOfDay)
                    ' Example: compression 5, bar date 09:30 on the same day, dDate 09:47:
                    ' dSessionDate is 09:30, 17 minutes, 3 whole bars, so the search date is
                    ' 09:45.
                    lMinutes = CInt(DateDiff(DateInterval.Minute, dSessionDate, dDate))
                    lNumBars = lMinutes \ mnCompression
                    ' The step back by one bar applies only when there is a remainder and
                    ' dSessionDate is later than dValidDate, which happens when dDate lies on a
                    ' later day than the bar found.
                    If lMinutes Mod mnCompression <> 0 AndAlso dSessionDate > dValidDate Then lNumBars = lNumBars - 1
                    ' The normalised date must appear in the cache exactly, because minute
                    ' searches below require an exact match.
                    dSearchDate = DateAdd(DateInterval.Minute, lNumBars * mnCompression, dSessionDate)
                Case enuPeriodicity.enuPeriodDaily
                    ' The daily session check runs on the unfixed clock.
                    dDate = moTradePeriod.UnfixDateDST(dDate)
                    Call GetDateZero(dDate, dTempDate)
                    ' Not in a session, or in the wrong time mode, fails validation.
                    If moTradePeriod.GetTradeSessionNumber(dTempDate, mnPeriodicity, bInSession) < 0 Or bInSession = False Then
                        lTBO = -1 : dValidDate = Nothing : Return False
                    ElseIf moTradePeriod.HasOvernightSessions Then
                        'BBB-1707 - For daily data we don't care about session endtimes, just start date
                        Return True
                    End If
                    ' The search date is the calendar day of the unfixed dDate with the bar's time
                    ' of day.
                    dSearchDate = dDate.Date.Add(dValidDate.TimeOfDay)
                Case Else
                    Return False
            End Select
        End If

        ' Minute bars and uncompressed periods need an exact match; compressed daily takes the
        ' floor bar.
        If mnPeriodicity = enuPeriodicity.enuPeriodMinutes OrElse mnCompression = 1 Then
            lTempTBO = BinarySearchDate(madDate, mlCount, dSearchDate, True)
        Else
            lTempTBO = BinarySearchDate(madDate, mlCount, dSearchDate, False)
        End If

        ' A result of 0, the first cached slot, is rejected here as well as -1.
        If lTempTBO <= 0 Then lTBO = -1 : dValidDate = Nothing : Return False

        dValidDate = madDate(lTempTBO)
        ' TBO is the index plus mlFirstTBO, as in ConvertDateToTBO.
        lTBO = lTempTBO + mlFirstTBO
        Return True
    End Function

    ''' <summary>
    ''' Moves a date to the daily bar it belongs to, or to the next daily bar when it lies outside a
    ''' session; returns False only for dates below the allowed minimum.
    ''' </summary>
    Private Function INSTradePeriodPC_AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTZ As Boolean, ByRef dAdjustDate As Date) As Boolean Implements INSTradePeriodPC.AdjustDailyDate
        Dim dDateTemp As Date, bInSession As Boolean

        If dDate < mdMinDate Then
            INSTradePeriodPC_AdjustDailyDate = False
            Exit Function
        End If

        ' A date that is not local is converted from the exchange time zone to the system time
        ' zone, with DST off.
        If Not bLocalTZ Then
            dDate = moTradePeriod.TimeZone.ConvertDateTo(dDate, goSystemTimeZone, False)
        End If

        ' Only the second argument is used, as the input to the session check below.
        GetDateZero(dDate, dDateTemp)

        'Recoded to do opening/closing date adjustments on 8/15/97.
        moTradePeriod.GetTradeSessionNumber(dDateTemp, enuPeriodicity.enuPeriodDaily, bInSession)
        ' The session check above always uses daily periodicity, whatever mnPeriodicity is; for
        ' daily bars the cache answers directly.
        If mnPeriodicity = enuPeriodicity.enuPeriodDaily Then
            If bInSession Then
                dAdjustDate = INSTradePeriodPC_MakeTradeDate(dDate)
            Else
                dAdjustDate = INSTradePeriodPC_NextTradeDate(dDate)
            End If
        Else
            ' For other periodicities the daily bar comes straight from the trade period,
            ' bypassing this object's cache.
            If bInSession Then
                dAdjustDate = moTradePeriod.MakeTradeDate(dDate, enuPeriodicity.enuPeriodDaily, 1, mbIgnoreHolidays)
            Else
                dAdjustDate = moTradePeriod.MakeNextTradeDate(dDate, enuPeriodicity.enuPeriodDaily, 1, mbIgnoreHolidays)
            End If
            ' MakeTradeDate and MakeNextTradeDate may land on a holiday, so the date is pushed
            ' forward one daily bar at a time until it is not one.
            If mbIgnoreHolidays = False Then
                Do While moTradePeriod.IsHoliday(dAdjustDate)
                    dAdjustDate = moTradePeriod.MakeNextTradeDate(dAdjustDate, enuPeriodicity.enuPeriodDaily, 1, mbIgnoreHolidays)
                Loop
            End If
        End If

        ' Reached on every path past the minimum-date check.
        Return True

    End Function

    ''' <summary>
    ''' True when dDate is inside the bounds, convertible, and either inside the cached span or
    ''' within MaxTBOSize bars of it.
    ''' </summary>
    Private Function INSTradePeriodPC_IsValidDate(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsValidDate
        Dim dMinDate As Date, dMaxDate As Date

        ' This function is temporarily used to distinguish holidays for
        ' CTradePeriodPC.  I don't think it really belongs here.

        If Not mbTBOInitialized Then
            ' Bounds may still be unset before the first fill.
            Call UpdateDateBounds()
        End If

        ' Dates outside the allowed range are invalid without touching the cache.
        If dDate < mdMinDate Or dDate > mdMaxDate Then
            Return False
        End If

        ' This call also grows the cache toward dDate, so most in-range dates land inside the span
        ' afterwards.
        If Me.CreateOffsetFromDate(dDate) < 0 Then
            Return False
        End If

        ' Only dates still beyond the cached span after growth reach here; their distance in bars
        ' is measured from the nearest cached edge.
        If dDate > madDate(mlCount - 1) Then
            dMinDate = madDate(mlCount - 1)
            dMaxDate = dDate
        ElseIf dDate < madDate(0) Then
            dMinDate = dDate
            dMaxDate = madDate(0)
        Else
            Return True
        End If

        ' Example: if MaxTBOSize returns 1000 and the gap is 1000 bars or more, the date is
        ' invalid; the sign is dropped by Abs.
        If Abs(moTradePeriod.NumTradeBarsBetween(dMinDate, dMaxDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)) >= MaxTBOSize(mnPeriodicity, mnCompression) Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Holiday test on the trade period's calendar, with no DST or offset handling applied here.
    ''' </summary>
    Public Function IsHoliday(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsHoliday
        Return moTradePeriod.IsHoliday(dDate)
    End Function

    Public Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer Implements INSTradePeriodPC.GetHolidays
        Return moTradePeriod.GetHolidays(adHolidayStart, adHolidayEnd)
    End Function

    ''' <summary>
    ''' bReverse removes the DST adjustment; otherwise it is applied.
    ''' </summary>
    Public Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date Implements INSTradePeriodPC.AdjustDateDST
        If bReverse Then
            Return moTradePeriod.UnfixDateDST(dDate)
        Else
            Return moTradePeriod.FixDateDST(dDate)
        End If
    End Function

    ''' <summary>
    ''' Bounds are recomputed first, so callers always get mdMaxDate relative to the current time.
    ''' </summary>
    Private Sub INSTradePeriodPC_GetDateBounds(ByRef dMinDate As Date, ByRef dMaxDate As Date) Implements INSTradePeriodPC.GetDateBounds
        Call UpdateDateBounds()
        dMinDate = mdMinDate
        dMaxDate = mdMaxDate
    End Sub

    ''' <summary>
    ''' Returns the date for a TBO, filling the cache on first use and growing it forward or
    ''' backward when the TBO lies outside it; Nothing when filling or growth fails or falls short.
    ''' </summary>
    Private Function CreateDateFromOffset(ByVal lTBO As Integer) As Date
        Dim lTempTBO As Integer, lGrowSize As Integer

        'NOTE: This function gets called in a multi-threaded way in 
        '  the indicators.

        Call UpdateDateBounds()

        ' Lazy first fill; the flag is set only after a successful fill, so a failure is retried
        ' on the next call.
        If mbTBOInitialized = False Then
            If Me.CalculateTBOInitial() = False Then
                Return Nothing
            Else
                mbTBOInitialized = True
            End If
        End If

        lTempTBO = lTBO - mlFirstTBO

        If lTempTBO >= mlCount Then
            ' Example: daily, mlCount 510, mlFirstTBO 500000, lTBO 500600: offset 600, growth 600
            ' - 510 + 100 = 190 bars, and index 600 exists if all are produced.
            lGrowSize = lTempTBO - mlCount + Me.GetGrowSize(True)
            If Me.CalculateTBOForward(lGrowSize) = False Then
                Return Nothing
            End If
        End If

        ' Recomputed before the backward test; forward growth leaves mlFirstTBO unchanged.
        lTempTBO = lTBO - mlFirstTBO
        If lTempTBO < 0 Then
            ' Example: lTBO 499990 gives -10, so 10 + 500 = 510 bars are prepended; mlFirstTBO
            ' becomes 499490 and the index is recomputed as 500.
            lGrowSize = 0 - lTempTBO + Me.GetGrowSize(False)
            If Me.CalculateTBOBackward(lGrowSize) = False Then
                Return Nothing
            Else
                lTempTBO = lTBO - mlFirstTBO
            End If
        End If

        ' Growth can produce fewer bars than asked, stopping at the bounds or when no further
        ' trade date exists, so the index may still be out of range.
        If lTempTBO < 0 Or lTempTBO > mlCount - 1 Then
            Return Nothing
        End If
        Return madDate(lTempTBO)

    End Function

    ''' <summary>
    ''' Returns the cache index (not the TBO) of the bar containing dDate, growing the cache toward
    ''' the date first; -1 on failure.
    ''' </summary>
    Private Function CreateOffsetFromDate(ByVal dDate As Date) As Integer
        Dim dTempDate As Date
        Dim lTBO As Integer
        Dim lGrowSize As Integer

        'NOTE: This function gets called in a multi-threaded way in 
        '  the indicators.

        Call UpdateDateBounds()

        ' Out-of-range dates raise an error rather than returning -1; ConvertDateToTBO only
        ' filters the lower bound before calling here.
        If dDate < mdMinDate Or dDate > mdMaxDate Then
            Err.Raise(vbObjectError + 1003, "CalculateTBO", moTradePeriod.Country & ":" & moTradePeriod.Exchange & " PC=" & Format(mnPeriodicity) & "/" & Format(mnCompression) & ": Invalid date for TBO calculation.  Date=" & Format(dDate))
        End If

        If Not mbTBOInitialized Then
            If Me.CalculateTBOInitial() = False Then
                Return -1
            Else
                mbTBOInitialized = True
            End If
        End If

        If dDate > madDate(mlCount - 1) Then
            dTempDate = moTradePeriod.UnfixDateDST(dDate)
            ' mdEndDate is the unfixed date of the last generated bar, so dDate is also unfixed
            ' before the bars between them are counted; the grow size adds slack beyond the exact
            ' gap.
            lGrowSize = moTradePeriod.NumTradeBarsBetween(mdEndDate, dTempDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)
            lGrowSize = lGrowSize + Me.GetGrowSize(True)
            If Me.CalculateTBOForward(lGrowSize) = False Then
                Return -1
            End If
        End If

        If dDate < madDate(0) Then
            dTempDate = moTradePeriod.UnfixDateDST(dDate)
            ' Mirror of the forward case, counting from dDate up to the first generated bar.
            lGrowSize = moTradePeriod.NumTradeBarsBetween(dTempDate, mdStartDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)
            lGrowSize = lGrowSize + Me.GetGrowSize(False)
            If Me.CalculateTBOBackward(lGrowSize) = False Then
                Return -1
            End If
        End If

        ' Backward growth stops near mdMinDate or when no earlier trade date exists, so the date
        ' can still precede the cache.
        If dDate < madDate(0) Then
            Return -1
        End If

        ' Floor search; the index is returned without adding mlFirstTBO.
        lTBO = Me.BinarySearchDate(madDate, mlCount, dDate, False)
        If lTBO < 0 Then
            Return -1
        End If
        Return lTBO

    End Function

    ''' <summary>
    ''' Generates bar dates into madDate starting from dDate, either downward from lEndIndex - 1 to
    ''' lStartIndex or upward, applying offset, holiday skips and DST fixing; returns how many dates
    ''' were stored, which can be fewer than requested.
    ''' </summary>
    Private Function CalculateTBO(ByVal dDate As Date, ByVal lStartIndex As Integer, ByVal lEndIndex As Integer, ByVal bBackWards As Boolean) As Integer
        Dim lTempIndex As Integer
        Dim dTempDate As Date
        Dim lNumCalculated As Integer
        Dim dScratchDate As Date

        ' dTempDate holds the last stored value (DST-fixed and offset); every new date must be
        ' strictly past it in the fill direction to be stored.
        dTempDate = moTradePeriod.FixDateDST(dDate)
        Me.AddDateOffset(dTempDate)
        If bBackWards Then
            ' The slot at lEndIndex already holds the anchor: the end date on the first fill, or
            ' the former first date after CalculateTBOBackward shifted the array up.
            lTempIndex = lEndIndex - 1
            Do While lTempIndex >= lStartIndex
                'Note: Since the tradedate of the sessionopen has to fall between 00:00:00
                '  and 23:59:59, the response to a date of a session open, like monday 01/04/1999
                '  00:00:00 would be monday 01/04/1999 17:00:00.  For MONTHLY data, the correct
                '  response is 01/01/1999 17:00:00, since starting with the THIS monthly bar (01/04)
                '  at 17:00:00 would cause Total to be off.  The –seconds(1) makes the date
                '  2 seconds before the monthlybar start/session open (55999), 1/3/1999 16:59:59 
                '  which puts the monthly bar at 12/31/1998 17:00:00, which is correct.
                dDate = FixDate(dDate.AddSeconds(-1))
                ' Moving one second before the current bar date and snapping with MakeTradeDate
                ' gives the previous bar.
                dDate = moTradePeriod.MakeTradeDate(dDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)
                If dDate = Nothing Then
                    Exit Do
                End If
                ' Updated even for dates that are not stored, so the next backward growth
                ' continues from the earliest bar produced.
                mdStartDate = dDate

                'This code gets used for intraday data and compressed
                '  daily or higher.  Normal daily data goes through the else
                '  with no need to call IsHoliday.  (dTempDate already had
                '  the holidays removed by MakeTradeDate.)
                If ((mnPeriodicity <> enuPeriodicity.enuPeriodDaily) Or _
                    ((mnPeriodicity = enuPeriodicity.enuPeriodDaily) And (mnCompression > 1))) And _
                     (mnPeriodicity <> enuPeriodicity.enuPeriodMinutes) Then
                    ' Compressed daily and weekly-or-longer bars: the offset date is moved forward
                    ' a day at a time off holidays instead of being dropped.
                    dScratchDate = dDate
                    Me.AddDateOffset(dScratchDate)
                    If mbIgnoreHolidays = False Then
                        Do While moTradePeriod.IsHoliday(dScratchDate)
                            dScratchDate = moTradePeriod.MakeNextTradeDate(dScratchDate, enuPeriodicity.enuPeriodDaily, 1, mbIgnoreHolidays)
                        Loop
                    End If
                    dScratchDate = moTradePeriod.FixDateDST(dScratchDate)
                    ' An equal date is skipped silently as a duplicate, and a later one is logged;
                    ' neither is stored, and the same slot is tried with the next earlier bar.
                    If dScratchDate >= dTempDate Then
                        If dScratchDate > dTempDate Then
                            Call modOTError.Log(moTradePeriod.Country & ":" & moTradePeriod.Exchange & ", " & "Duplicate/invalid TBOs calculated; CurrentDate=" & Format(dDate) & ", PrevDate=" & Format(dTempDate))
                        End If
                    Else
                        madDate(lTempIndex) = dScratchDate
                        lTempIndex = lTempIndex - 1
                        lNumCalculated = lNumCalculated + 1
                        dTempDate = dScratchDate
                    End If
                Else
                    ' Minute bars and uncompressed daily bars: a bar whose own date is a holiday
                    ' is dropped unless holidays are ignored.
                    dScratchDate = dDate
                    Me.AddDateOffset(dScratchDate)
                    If (mbIgnoreHolidays = True) OrElse moTradePeriod.IsHoliday(dDate) = False Then
                        dScratchDate = moTradePeriod.FixDateDST(dScratchDate)
                        If dScratchDate >= dTempDate Then
                            If dScratchDate > dTempDate Then
                                Call modOTError.Log(moTradePeriod.Country & ":" & moTradePeriod.Exchange & ", " & "Duplicate/invalid TBOs calculated; CurrentDate=" & Format(dDate) & ", PrevDate=" & Format(dTempDate))
                            End If
                        Else
                            madDate(lTempIndex) = dScratchDate
                            lTempIndex = lTempIndex - 1
                            lNumCalculated = lNumCalculated + 1
                            dTempDate = dScratchDate
                        End If
                    End If
                End If
                ' The loop ends after the first date below mdMinDate is produced, and that date
                ' may already have been stored.
                If dScratchDate < mdMinDate Then
                    Exit Do
                End If
            Loop
        Else
            ' When extending, lStartIndex holds the current last date, so writing begins one slot
            ' after it; the first fill starts at index 0 and writes every slot.
            If lStartIndex > 0 Then
                'This is done because each day there is data, a TBO is calculated, so in each end position,
                'we calculate an extra TBO (ignore it) to fill the line graphs 1 day further.
                lTempIndex = lStartIndex + 1
            Else
                lTempIndex = lStartIndex
            End If

            Do While lTempIndex <= lEndIndex
                ' Each step asks for the bar after the current one.
                dDate = moTradePeriod.MakeNextTradeDate(dDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)
                If dDate = Nothing Then
                    Exit Do
                End If
                ' mdEndDate follows every generated bar, and the first bar written at index 0 also
                ' sets mdStartDate.
                mdEndDate = dDate
                If lTempIndex = 0 Then
                    mdStartDate = dDate
                End If

                'This code gets used for intraday data and compressed
                '  daily or higher.  Normal daily data goes through the else
                '  with no need to call IsHoliday.  (dTempDate already had
                '  the holidays removed by MakeTradeDate.)
                If ((mnPeriodicity <> enuPeriodicity.enuPeriodDaily) Or _
                    ((mnPeriodicity = enuPeriodicity.enuPeriodDaily) And (mnCompression > 1))) And _
                     (mnPeriodicity <> enuPeriodicity.enuPeriodMinutes) Then
                    dScratchDate = dDate
                    Me.AddDateOffset(dScratchDate)
                    If mbIgnoreHolidays = False Then
                        Do While moTradePeriod.IsHoliday(dScratchDate)
                            dScratchDate = moTradePeriod.MakeNextTradeDate(dScratchDate, enuPeriodicity.enuPeriodDaily, 1, mbIgnoreHolidays)
                        Loop
                    End If
                    dScratchDate = moTradePeriod.FixDateDST(dScratchDate)
                    ' Mirror of the backward check: only dates strictly later than the last stored
                    ' value are stored.
                    If dScratchDate <= dTempDate Then
                        If dScratchDate < dTempDate Then
                            Call modOTError.Log(moTradePeriod.Country & ":" & moTradePeriod.Exchange & ", " & "Duplicate/invalid TBOs calculated; CurrentDate=" & Format(dDate) & ", PrevDate=" & Format(dTempDate))
                        End If
                    Else
                        madDate(lTempIndex) = dScratchDate
                        lTempIndex = lTempIndex + 1
                        lNumCalculated = lNumCalculated + 1
                        dTempDate = dScratchDate
                    End If
                Else
                    dScratchDate = dDate
                    Me.AddDateOffset(dScratchDate)
                    If (mbIgnoreHolidays = True) OrElse moTradePeriod.IsHoliday(dDate) = False Then
                        dScratchDate = moTradePeriod.FixDateDST(dScratchDate)
                        If dScratchDate <= dTempDate Then
                            If dScratchDate < dTempDate Then
                                Call modOTError.Log(moTradePeriod.Country & ":" & moTradePeriod.Exchange & ", " & "Duplicate/invalid TBOs calculated; CurrentDate=" & Format(dDate) & ", PrevDate=" & Format(dTempDate))
                            End If
                        Else
                            madDate(lTempIndex) = dScratchDate
                            lTempIndex = lTempIndex + 1
                            lNumCalculated = lNumCalculated + 1
                            dTempDate = dScratchDate
                        End If
                    End If
                End If
                ' Periodicities at or below daily in the enum order stop once past mdMaxDate;
                ' longer ones stop only at lEndIndex or when no next date is returned.
                If mnPeriodicity <= enuPeriodicity.enuPeriodDaily And dScratchDate > mdMaxDate Then
                    Exit Do
                End If
            Loop
        End If
        ' Callers compare this count with the number of slots they reserved and trim the array.
        Return lNumCalculated

    End Function

    ''' <summary>
    ''' Searches the first lNumVals entries; with bExactMatch it returns the matching index or -1,
    ''' otherwise the index of the last entry at or before the value.
    ''' </summary>
    Private Function BinarySearchDate(ByRef adVals() As Date, ByVal lNumVals As Integer, ByVal dSearchVal As Date, ByVal bExactMatch As Boolean) As Integer
        Dim lPos As Integer

        ' The slack beyond lNumVals is never searched.
        lPos = System.Array.BinarySearch(adVals, 0, lNumVals, dSearchVal)
        If lPos < 0 Then
            If bExactMatch Then
                'BinarySearch failed to find exact match, and exact match is
                '  required.
                Return -1
            Else
                ' Array.BinarySearch returns the complement of the insertion point when there is
                ' no match; for [10, 20, 30] and 25 that is -3, Not gives 2, minus 1 gives index 1
                ' (value 20), and a value below 10 gives -1.
                lPos = (Not lPos) - 1
                If lPos < 0 Or lPos > lNumVals Then
                    Return -1
                End If
            End If
        End If

        Return lPos

    End Function

    ''' <summary>
    ''' Copies lCount dates from lFrom to lTo within the same array.
    ''' </summary>
    Private Sub MoveDateArray(ByRef adDate() As Date, ByVal lTo As Integer, ByVal lFrom As Integer, ByVal lCount As Integer)
        Dim lIndex As Integer

        'If ignoring this isn't a problem then might as well not
        '  call this if only copying values above it.
        If lTo = lFrom Then
            Exit Sub
        End If

        ' Copying through a buffer makes overlapping moves in either direction safe, such as
        ' shifting 510 dates from index 0 up to index 500.
        Dim adTemp(lCount - 1) As Date

        For lIndex = 0 To lCount - 1
            adTemp(lIndex) = adDate(lFrom + lIndex)
        Next lIndex
        For lIndex = 0 To lCount - 1
            adDate(lTo + lIndex) = adTemp(lIndex)
        Next lIndex

    End Sub

    ''' <summary>
    ''' First fill of the cache: chooses the end date, stores it in the last slot and fills the
    ''' rest; returns False on any exception.
    ''' </summary>
    Private Function CalculateTBOInitial() As Boolean
        Dim lCtr As Short

        Try

            ' lCtr records the last step reached, for the failure log.
            lCtr = 1
            mdEndDate = Me.DetermineInitialDate
            Me.AddDateOffset(mdEndDate)

            lCtr = 2
            ' Restores the base TBO, so a fresh fill numbers its bars from the same value each
            ' time.
            mlFirstTBO = 500000

            lCtr = 3
            ' The last slot holds the DST-fixed end date, the anchor for the backward fill.
            madDate(mlCount - 1) = moTradePeriod.FixDateDST(mdEndDate)

            'Notalmente, se ve a partir de aquí la diferencia entre los distintos
            'procesos para los distintos periodos
            lCtr = 5 '2.

            ' Compressed daily and longer periods fill forward from the fixed base date across the
            ' whole array, so compressed bars are always grouped from the same starting point;
            ' other cases fill backward from the end date.
            If mnPeriodicity >= enuPeriodicity.enuPeriodDaily And mnCompression <> 1 Then
                If Me.CalculateTBO(#10/23/1989#, 0, mlCount - 1, False) < 0 Then
                    Return False
                End If
            Else
                If Me.CalculateTBO(mdEndDate, 0, mlCount - 1, True) < 0 Then
                    Return False
                End If
            End If

            Return True

        Catch ex As Exception

            ' After logging, the function falls through to its default return value False, leaving
            ' mbTBOInitialized unset.
            modOTError.Log(Me.Description & ": CalculateTBOInitial failed. " & _
                            "Err=" & Err.Number & ", " & Err.Description & ", " & "Step=" & lCtr & _
                            ", mlCount=" & mlCount)
            modOTError.LogError(ex, Err.Number, Err.Description, False)

        End Try

    End Function

    ''' <summary>
    ''' Appends up to lGrowSize bars after the last cached date; mlFirstTBO is unchanged, so
    ''' existing TBOs keep their dates.
    ''' </summary>
    Private Function CalculateTBOForward(ByVal lGrowSize As Integer) As Boolean
        Dim lNewCount As Integer, lNumCalculated As Integer

        lNewCount = mlCount + lGrowSize
        ReDim Preserve madDate(lNewCount - 1)
        ' Passing mlCount - 1 as the start makes CalculateTBO begin writing at mlCount, the first
        ' new slot.
        lNumCalculated = Me.CalculateTBO(mdEndDate, mlCount - 1, lNewCount - 1, False)
        If lNumCalculated < 0 Then
            Return False
        End If
        ' Example: asked for 190 but only 120 produced; the array is trimmed to mlCount + 120 so
        ' no empty slots remain for the binary search.
        If lNumCalculated < lGrowSize Then
            ReDim Preserve madDate(mlCount + lNumCalculated - 1)
        End If
        mlCount = mlCount + lNumCalculated
        Return True
    End Function

    ''' <summary>
    ''' Prepends up to lGrowSize bars before the first cached date, shifting existing dates up and
    ''' lowering mlFirstTBO so each existing date keeps its TBO.
    ''' </summary>
    Private Function CalculateTBOBackward(ByVal lGrowSize As Integer) As Boolean
        Dim lNewCount As Integer, lNumCalculated As Integer

        lNewCount = mlCount + lGrowSize
        ReDim Preserve madDate(lNewCount - 1)
        ' Existing dates move up to start at lGrowSize, freeing slots 0 to lGrowSize - 1 for
        ' CalculateTBO to fill downward.
        Call MoveDateArray(madDate, lGrowSize, 0, mlCount)
        lNumCalculated = Me.CalculateTBO(mdStartDate, 0, lGrowSize, True)
        If lNumCalculated < 0 Then
            Return False
        End If
        If lNumCalculated < lGrowSize Then
            ' Example: 500 slots reserved but only 300 filled, at indexes 200 to 499; the move
            ' takes mlCount + 300 dates from index 200 down to 0, then the array is trimmed.
            Call MoveDateArray(madDate, 0, lGrowSize - lNumCalculated, mlCount + lNumCalculated)
            ReDim Preserve madDate(mlCount + lNumCalculated - 1)
        End If
        mlCount = mlCount + lNumCalculated
        ' Example: 500 bars prepended to a cache starting at TBO 500000 make mlFirstTBO 499500,
        ' and the former first date now at index 500 still has TBO 500000.
        mlFirstTBO = mlFirstTBO - lNumCalculated
        Return True

    End Function

    ''' <summary>
    ''' Number of extra bars added on top of the exact gap whenever the cache grows, so repeated
    ''' nearby requests do not each trigger growth.
    ''' </summary>
    Private Function GetGrowSize(ByVal bForward As Boolean) As Integer
        Dim lGrowSize As Integer

        Select Case mnPeriodicity
            Case enuPeriodicity.enuPeriodMinutes
                'Changed to 500 bars, because these have a large amount
                '  of data usually, closer to 500k each.  This way, we will only
                '  load 500 day of data for toolbar clicks, velocity, etc.
                'This is important because intraday, accessing the TBO calculations
                '  is the biggest timesink in the initial "Calculate" events.
                '  This change will alos decrease the "lags" we see with large
                '  intraday FDs, since less TBOs needed to be calculated.  As far
                '  as savings, we catch up about a month after when we past the 500
                '  day mark in the early processing, due to the smaller fill size.
                lGrowSize = 500
            Case enuPeriodicity.enuPeriodDaily
                ' For daily through yearly the backward chunk is larger than the forward one.
                lGrowSize = CInt(IIf(bForward, 100, 500))
            Case enuPeriodicity.enuPeriodWeekly
                lGrowSize = CInt(IIf(bForward, 50, 200))
            Case enuPeriodicity.enuPeriodMonthly
                lGrowSize = CInt(IIf(bForward, 30, 100))
            Case enuPeriodicity.enuPeriodQuarterly
                lGrowSize = CInt(IIf(bForward, 10, 50))
            Case enuPeriodicity.enuPeriodYearly
                lGrowSize = CInt(IIf(bForward, 10, 30))
            Case Else
                lGrowSize = 500
        End Select
        Return lGrowSize

    End Function

    ''' <summary>
    ''' Recomputes mdMaxDate as a periodicity-dependent horizon past now, snapped to a non-holiday
    ''' bar, and computes mdMinDate when it is unset or not below the new maximum.
    ''' </summary>
    Private Sub UpdateDateBounds()

        Select Case mnPeriodicity
            Case enuPeriodicity.enuPeriodMinutes
                'This insures that we can get through +10 years
                '  of prices once for each splitfactor reset.
                mdMaxDate = DateAdd(DateInterval.Day, 3650, MyNow())
            Case enuPeriodicity.enuPeriodDaily
                mdMaxDate = DateAdd(DateInterval.Day, 10000, MyNow())
            Case enuPeriodicity.enuPeriodWeekly
                mdMaxDate = DateAdd(DateInterval.WeekOfYear, 1000, MyNow())
            Case enuPeriodicity.enuPeriodMonthly
                mdMaxDate = DateAdd(DateInterval.Month, 1000, MyNow())
            Case enuPeriodicity.enuPeriodQuarterly
                mdMaxDate = DateAdd(DateInterval.Quarter, 500, MyNow())
            Case enuPeriodicity.enuPeriodYearly
                mdMaxDate = DateAdd(DateInterval.Year, 100, MyNow())
            Case Else
                mdMaxDate = DateAdd(DateInterval.Day, 100, MyNow())
        End Select

        'Max doesn't have to be past 1/18/2038
        If mdMaxDate > #1/18/2038# Then
            ' The horizon is capped at a fixed latest date.
            mdMaxDate = #1/18/2038#
        End If

        ' Snapped to the next bar boundary, then moved forward past holidays day by day unless
        ' holidays are ignored.
        mdMaxDate = moTradePeriod.MakeNextTradeDate(mdMaxDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)
        If mbIgnoreHolidays = False Then
            Do While moTradePeriod.IsHoliday(mdMaxDate)
                mdMaxDate = moTradePeriod.MakeNextTradeDate(mdMaxDate, enuPeriodicity.enuPeriodDaily, 1, mbIgnoreHolidays)
            Loop
        End If
        mdMaxDate = moTradePeriod.FixDateDST(mdMaxDate)

        ' Once set, mdMinDate survives later calls; Reset clears it so it is computed again.
        If mdMinDate = Nothing OrElse mdMinDate >= mdMaxDate Then
            If mnPeriodicity <> enuPeriodicity.enuPeriodMinutes Then
                ' Non-minute periods start from a fixed earliest date.
                mdMinDate = #1/1/1970#
            Else
                'Starting at midnight should be fine and should solve the problem
                'if we invalidate the first day.
                Dim dDateZero As Date = Nothing
                Dim dDate As DateTime = GetDateZero(mdMaxDate, dDateZero)

                'Make sure we include all bars possible in initial data.
                'In intraday data the bar size can vary from a single bar
                '  as low as one a day (n=0) to as high as one a minute hour.
                Dim lNumMinutesPerDay As Integer = 0
                Dim nTradeSession As Integer
                With moTradePeriod
                    For nTradeSession = 0 To .NumSessions - 1
                        ' Counts bars per session, rounding a partial bar up: a 390-minute session
                        ' at compression 5 gives 78 bars, and at compression 7 gives 55 whole bars
                        ' plus 1.
                        Dim lMinutes As Integer = CInt(DateDiff(DateInterval.Minute, dDate.AddTicks(.SessionOpen(nTradeSession).Ticks), dDate.AddTicks(.SessionClose(nTradeSession).Ticks)))
                        lNumMinutesPerDay = lNumMinutesPerDay + lMinutes \ mnCompression
                        If lMinutes Mod mnCompression > 0 Then lNumMinutesPerDay = lNumMinutesPerDay + 1
                    Next
                End With

                ' CInt rounds to the nearest integer: 78 bars give 78 / 7 + 1 = 12.14, so 12.
                Dim lNumWeeks As Integer = CInt(lNumMinutesPerDay / 7 + 1)

                'Changed to search for 1st week of date for trade open
                'so front end date list querys will include all prices
                'from first price to new end of date.

                If mbTBOInitialized And mlCount > 0 Then
                    ' The walk back starts from the first cached date once filled, else from now.
                    mdMinDate = madDate(0)
                Else
                    mdMinDate = MyNow()
                End If

                Dim lTBOCtr As Integer = mlFirstTBO
                ' Steps back one day per lNumWeeks TBOs from mlFirstTBO; example: compression 1
                ' with one 390-minute session gives lNumWeeks 57, and counting down from 500000
                ' while above 114 takes about 8770 steps, so about 8770 days back unless the floor
                ' is hit.
                Do While lTBOCtr > 2 * lNumWeeks
                    mdMinDate = DateAdd(DateInterval.Day, -1, mdMinDate)

                    'We cap at 1/1/1970 as for all other period types
                    If mdMinDate < #1/1/1970# Then
                        mdMinDate = #1/1/1970#
                        Exit Do
                    End If
                    lTBOCtr = lTBOCtr - lNumWeeks
                Loop
            End If

            ' The computed minimum is snapped to its bar, then moved forward while it is on or
            ' before the fixed earliest date or is a holiday.
            mdMinDate = moTradePeriod.MakeTradeDate(mdMinDate, mnPeriodicity, mnCompression, mbIgnoreHolidays)
            Do While mdMinDate <= #1/1/1970# OrElse _
                     mbIgnoreHolidays = False AndAlso moTradePeriod.IsHoliday(mdMinDate)
                ' Intraday periods advance a day at a time; others advance by their own
                ' periodicity with compression 1.
                If IsIntradayPeriodicity(mnPeriodicity) Then
                    mdMinDate = moTradePeriod.MakeNextTradeDate(mdMinDate, enuPeriodicity.enuPeriodDaily, 1, mbIgnoreHolidays)
                Else
                    mdMinDate = moTradePeriod.MakeNextTradeDate(mdMinDate, mnPeriodicity, 1, mbIgnoreHolidays)
                End If
            Loop
            ' Stored DST-fixed, like the cached dates it is compared with.
            mdMinDate = moTradePeriod.FixDateDST(mdMinDate)
        End If
    End Sub

    ''' <summary>
    ''' Sets the bar count per year: fixed counts for daily and weekly, today's first session length
    ''' divided by the bar length for minutes, and 1 for anything else.
    ''' </summary>
    Private Sub CalcNumBarsPerYear()
        Dim dStart As Date, dEnd As Date

        Select Case mnPeriodicity
            Case enuPeriodicity.enuPeriodDaily
                ' Changed to 260 on 8 Jan 2009, continuing with same logic for other periodicities
                mlNumBarsPerYear = 260
                Return
            Case enuPeriodicity.enuPeriodWeekly
                ' 52 weeks in year 
                mlNumBarsPerYear = 52
                Return
            Case enuPeriodicity.enuPeriodMinutes
                Dim dToday As DateTime = MyNow()
                dStart = Me.SessionOpenDate(dToday, 0)
                dEnd = Me.SessionCloseDate(dToday, 0)
                ' Example: session 0 runs 390 minutes today and compression is 5, so 260 * 390 / 5
                ' = 20280; a negative span is made positive by Abs.
                mlNumBarsPerYear = CInt(260 * (CDbl(Abs(dEnd.Ticks - dStart.Ticks)) / CDbl((mnCompression * DATE_MINUTE.Ticks))))
                Return
            Case Else
                ' Monthly, quarterly, yearly and any other periodicity get 1.
                mlNumBarsPerYear = 1
        End Select
    End Sub

    ''' <summary>
    ''' Session membership only, with no holiday check, on the unfixed clock.
    ''' </summary>
    Private Function InSessionInternal(ByVal dDate As Date) As Boolean
        Dim dDateZero As Date = Nothing
        Dim bCorrectTimeMode As Boolean = Nothing
        Dim lSessionNumber As Integer

        dDate = moTradePeriod.UnfixDateDST(dDate)
        Call GetDateZero(dDate, dDateZero)
        lSessionNumber = moTradePeriod.GetTradeSessionNumber(dDateZero, mnPeriodicity, bCorrectTimeMode)
        Return bCorrectTimeMode AndAlso Not (lSessionNumber < 0)
    End Function

    ''' <summary>
    ''' End date for the first fill: the next bar boundary two days past now, stepped back off
    ''' holidays.
    ''' </summary>
    Private Function DetermineInitialDate() As Date
        ' BBB-2230
        Dim gdTickMinIni As Date = MyNow()
        Dim gnPeriodicity_Renamed As enuPeriodicity = mnPeriodicity
        Dim gnCompression_Renamed As Short = mnCompression

        ' Compressed non-intraday periods use the next longer periodicity at compression 1 for
        ' this step: daily becomes weekly, weekly monthly, monthly quarterly, and yearly stays
        ' yearly.
        If (Not IsIntradayPeriodicity(mnPeriodicity)) AndAlso mnCompression > 1 Then
            Select Case mnPeriodicity
                Case enuPeriodicity.enuPeriodDaily
                    gnPeriodicity_Renamed = enuPeriodicity.enuPeriodWeekly
                Case enuPeriodicity.enuPeriodWeekly
                    gnPeriodicity_Renamed = enuPeriodicity.enuPeriodMonthly
                Case enuPeriodicity.enuPeriodMonthly
                    gnPeriodicity_Renamed = enuPeriodicity.enuPeriodQuarterly
                Case enuPeriodicity.enuPeriodQuarterly
                    gnPeriodicity_Renamed = enuPeriodicity.enuPeriodYearly
                Case enuPeriodicity.enuPeriodYearly
                Case Else
                    Throw New ApplicationException("Invalid periodicity: " & mnPeriodicity.ToString)
            End Select

            gnCompression_Renamed = 1

        End If

        Dim dInitialDate As Date
        ' Two days past now, snapped to the next bar boundary.
        dInitialDate = moTradePeriod.MakeNextTradeDate(gdTickMinIni.AddDays(2), gnPeriodicity_Renamed, gnCompression_Renamed, mbIgnoreHolidays)
        If mbIgnoreHolidays = False Then
            Do While moTradePeriod.IsHoliday(dInitialDate)
                ' A holiday is skipped by stepping one second back and snapping to the bar
                ' containing that moment, repeated until the date is not a holiday.
                dInitialDate = dInitialDate.AddSeconds(-1)
                dInitialDate = moTradePeriod.MakeTradeDate(dInitialDate, gnPeriodicity_Renamed, gnCompression_Renamed, mbIgnoreHolidays)
            Loop
        End If

        Return dInitialDate

    End Function

    ''' <summary>
    ''' Shifts a date by mnOffset units of mnOffsetPeriodicity, in place; a zero offset leaves it
    ''' unchanged.
    ''' </summary>
    Private Sub AddDateOffset(ByRef dDate As Date)
        Dim gnOffset As Integer = mnOffset
        Dim gnOffsetPeriodicity As enuPeriodicity = mnOffsetPeriodicity

        If gnOffset <> 0 Then
            Select Case gnOffsetPeriodicity
                Case enuPeriodicity.enuPeriodMinutes
                    dDate = dDate.AddMinutes(gnOffset)
                Case enuPeriodicity.enuPeriodDaily
                    dDate = dDate.AddDays(gnOffset)
                Case enuPeriodicity.enuPeriodWeekly
                    ' Weekly units count 5 days, so an offset of 2 adds 10 days.
                    dDate = dDate.AddDays(gnOffset * 5)
                Case enuPeriodicity.enuPeriodMonthly
                    ' AddMonths keeps the day of month where it exists and otherwise uses the last
                    ' day of the target month.
                    dDate = dDate.AddMonths(gnOffset)
                Case enuPeriodicity.enuPeriodQuarterly
                    dDate = dDate.AddMonths(gnOffset * 3)
                Case enuPeriodicity.enuPeriodYearly
                    dDate = dDate.AddYears(gnOffset)
                Case Else
                    ' Any other offset periodicity throws, stopping the fill that called it.
                    Throw New NotSupportedException(String.Format("{0} not suported as trade period offset", mnOffsetPeriodicity))
            End Select
        End If
    End Sub

#Region "Public Properties to Access INSTradePeriodPC interface"
    ''' <summary>
    ''' Public read-only copies of the periodicity and compression fields, also used by Initialize
    ''' when sizing compressed arrays.
    ''' </summary>
    Public ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Periodicity = mnPeriodicity
        End Get
    End Property

    Public ReadOnly Property Compression() As Short
        Get
            Compression = mnCompression
        End Get
    End Property

    Public ReadOnly Property BasePeriodicity() As enuPeriodicity Implements INSTradePeriodPC.BasePeriodicity
        Get
            Return mnBasePeriodicity
        End Get
    End Property

    Public ReadOnly Property BaseCompression() As Short Implements INSTradePeriodPC.BaseCompression
        Get
            Return mnBaseCompression
        End Get
    End Property

    Friend Overrides ReadOnly Property Country() As String
        Get
            Return moTradePeriod.Country
        End Get
    End Property

    Friend Overrides ReadOnly Property Exchange() As String
        Get
            Return moTradePeriod.Exchange
        End Get
    End Property
    Friend Overrides ReadOnly Property CalculatedTimeZone() As EldeLin.enuNSTimeZone
        Get
            Return Me.moTradePeriod.CalculatedTimeZone
        End Get
    End Property
    Public ReadOnly Property HasOvernightSessions() As Boolean Implements INSTradePeriodPC.HasOvernightSessions
        Get
            Return moTradePeriod.HasOvernightSessions
        End Get
    End Property

    Public Property TradePeriod() As CTradePeriod
        Get
            TradePeriod = moTradePeriod
        End Get
        Set(ByVal Value As CTradePeriod)
            moTradePeriod = Value
        End Set
    End Property

    Public WriteOnly Property AllSessions() As Boolean
        Set(ByVal Value As Boolean)
            Dim bAllSessions As Boolean = moTradePeriod.AllSessions
        End Set
    End Property
    ''' <summary>
    ''' Label used in failure logs; "N/A" once the trade period is released, for example after
    ''' Terminate.
    ''' </summary>
    Public ReadOnly Property Description() As String
        Get
            If moTradePeriod Is Nothing Then
                Return "N/A"
            End If
            Return moTradePeriod.Country & ";" & moTradePeriod.Exchange & " " & mnPeriodicity & "/" & mnCompression
        End Get
    End Property

    Public ReadOnly Property TickSize() As Double Implements INSTradePeriodPC.TickSize
        Get
            Return moTradePeriod.TickSize
        End Get
    End Property

    Public ReadOnly Property PriceModifier() As Double Implements INSTradePeriodPC.PriceModifier
        Get
            Return moTradePeriod.PriceModifier
        End Get
    End Property

#End Region

#Region "EldeLin.INSTradePeriodPC Members"

    Private ReadOnly Property AllSessions1() As Boolean Implements EldeLin.INSTradePeriodPC.AllSessions
        Get
            Return moTradePeriod.AllSessions
        End Get
    End Property

    Private ReadOnly Property NumSessions() As Short Implements INSTradePeriodPC.NumSessions
        Get
            Return moTradePeriod.NumSessions
        End Get
    End Property

    Private ReadOnly Property NumDailySessions() As Short Implements INSTradePeriodPC.NumDailySessions
        Get
            Return moTradePeriod.NumDailySessions
        End Get
    End Property

    ''' <summary>
    ''' Session open for the given date and session number, with the same DST round trip as
    ''' MakeOpenDate; dates below mdMinDate raise.
    ''' </summary>
    Private ReadOnly Property SessionOpenDate(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionOpen
        Get

            If dWeekDate < mdMinDate Then
                Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_SessionOpen", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & mnPeriodicity & "/" & mnCompression & ": Invalid date: " & Format(dWeekDate))
            End If

            ' Unfixed before the lookup and fixed again on the result.
            dWeekDate = moTradePeriod.UnfixDateDST(dWeekDate)
            Dim dTemp1 As Date = moTradePeriod.SessionOpenDate(dWeekDate, nSession, mnPeriodicity)

            dTemp1 = moTradePeriod.FixDateDST(dTemp1)

            Return dTemp1

        End Get
    End Property

    ''' <summary>
    ''' Mirror of SessionOpenDate, returning the session's close.
    ''' </summary>
    Private ReadOnly Property SessionCloseDate(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionClose
        Get

            If dWeekDate < mdMinDate Then
                Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_SessionClose", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & mnPeriodicity & "/" & mnCompression & ": Invalid date: " & Format(dWeekDate))
            End If

            dWeekDate = moTradePeriod.UnfixDateDST(dWeekDate)
            Dim dTemp1 As Date = moTradePeriod.SessionCloseDate(dWeekDate, nSession, mnPeriodicity)

            dTemp1 = moTradePeriod.FixDateDST(dTemp1)
            Return dTemp1

        End Get
    End Property

    ''' <summary>
    ''' Session number on the unfixed clock; the time-mode flag from the lookup is not checked here.
    ''' </summary>
    Private ReadOnly Property SessionNumber(ByVal dDate As Date) As Short Implements INSTradePeriodPC.SessionNumber
        Get

            If dDate < mdMinDate Then
                Err.Raise(vbObjectError + 1001, "INSTradePeriodPC_SessionNumber", moTradePeriod.Country & ";" & moTradePeriod.Exchange & " PC=" & mnPeriodicity & "/" & mnCompression & ": Invalid date: " & Format(dDate))
            End If
            dDate = moTradePeriod.UnfixDateDST(dDate)
            Dim dTemp1 As Date = Nothing
            Call GetDateZero(dDate, dTemp1)
            Dim bCorrectTimeMode As Boolean = Nothing
            Dim lTemp1 As Short = moTradePeriod.GetTradeSessionNumber(dTemp1, mnPeriodicity, bCorrectTimeMode)

            ' A date outside every session maps to the last session index: NumSessions - 1 for
            ' intraday periods, NumDailySessions - 1 otherwise.
            If lTemp1 < 0 Then
                lTemp1 = CShort(IIf(IsIntradayPeriodicity(mnPeriodicity), moTradePeriod.NumSessions - 1, moTradePeriod.NumDailySessions - 1))
            End If
            Return lTemp1

        End Get
    End Property

    Private ReadOnly Property Periodicity1() As enuPeriodicity Implements INSTradePeriodPC.Periodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    Private ReadOnly Property Compression1() As Short Implements INSTradePeriodPC.Compression
        Get
            Return mnCompression
        End Get
    End Property

    Private Sub SetDP(ByVal oDP As EldeLin.COTDPBase) Implements INSTradePeriodPC.SetDP

    End Sub

    Private ReadOnly Property Symbol() As String Implements INSTradePeriodPC.Symbol
        Get
            Return moTradePeriod.Symbol
        End Get
    End Property

    Private ReadOnly Property Country1() As String Implements INSTradePeriodPC.Country
        Get
            Return moTradePeriod.Country
        End Get
    End Property

    Private ReadOnly Property Exchange1() As String Implements INSTradePeriodPC.Exchange
        Get
            Return moTradePeriod.Exchange
        End Get
    End Property

    Private ReadOnly Property Offset() As Integer Implements INSTradePeriodPC.Offset
        Get
            Return mnOffset
        End Get
    End Property

    Private ReadOnly Property NumBarsPerYear() As Integer Implements INSTradePeriodPC.NumBarsPerYear
        Get
            ' Computed lazily on first read; zero means it has not been computed yet.
            If mlNumBarsPerYear = Nothing Then
                CalcNumBarsPerYear()
            End If
            Return mlNumBarsPerYear
        End Get
    End Property

    Private ReadOnly Property TimeZone1() As enuNSTimeZone Implements INSTradePeriodPC.TimeZone
        Get
            Return moTradePeriod.TimeZone.Id
        End Get
    End Property

#End Region

End Class
