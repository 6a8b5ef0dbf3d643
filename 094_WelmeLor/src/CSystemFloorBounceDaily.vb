' Builds a trend-class trading system that takes the high, low and close of the month before each
' bar's month from a monthly series. It turns them into four resistance and four support floor
' pivot levels, and signals bars that pierce a level but close back across it. CreatePlot and
' CreateSignals both go through RunSignals, which walks the data one session at a time.
' FindLastOpenDaily or FindSessionOpenDaily picks the first session, FindSessionEndDaily bounds
' each one, GetRangeDaily supplies the prior-month range and FloorPivotLevels the levels. Levels
' are drawn across whole sessions when plotting, while signals stay inside the requested record
' window.
Imports EldeLin

Public Class CSystemFloorBounceDaily
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system and its lines for the host, in the order the code reads manLine*(0..7); it has no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Floor Pivot Bounce Daily", "FPBD", "Bounces off the floor pivot levels of the previous month")
        ' Indices 0 to 3 are the supports and 4 to 7 the resistances, the same indexes RunSignals
        ' uses into the colour, style and width arrays.
        InitializeDisplaySettings(8, New String() {"S1", "S2", "S3", "S4", "R1", "R2", "R3", "R4"})
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    ''' <summary>
    ''' First bar of the range GetRange copies from; GetRange returns False while it is negative.
    ''' </summary>
    Protected mnPrevOpenBar As Integer
    ''' <summary>
    ''' Start bar of the session RunSignals processed last; reset to -1 at the start of each run.
    ''' </summary>
    Private mnPrevOpenBarDaily As Integer

    ''' <summary>
    ''' Covers every record and draws the eight levels for each session, but also adds signals
    ''' because RunSignals always writes to oSignals. Exceptions the filter accepts are logged and
    ''' swallowed; others propagate.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim sCodeLine As String = String.Empty
        Try

            ' Run the system into the signal store
            RunSignals(0, oDP.NumRec, oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCodeLine)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCodeLine, False)
        End Try
    End Sub
    ''' <summary>
    ''' Passing Nothing for the plot works only because bPlot False keeps RunSignals from touching
    ''' oPlot.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim sCodeLine As String = String.Empty
        Try

            ' Run the system into the signal store
            RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCodeLine)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCodeLine, False)
        End Try
    End Sub
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        Dim sCodeLine As String = String.Empty
        Try

            ' A fixed 500 bars, whatever afMaxParam holds, since the system declares no
            ' parameters.
            WarmupPeriod = 500

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCodeLine)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCodeLine, False)
        End Try
    End Function
    ''' <summary>
    ''' Processes whole sessions from the one holding nStartRec onwards, recomputing the pivot
    ''' levels once per session and testing each bar of that session against them.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)

        Dim fR1 As Single
        Dim fR2 As Single
        Dim fR3 As Single
        Dim fR4 As Single
        Dim fS1 As Single
        Dim fS2 As Single
        Dim fS3 As Single
        Dim fS4 As Single


        ' Yearly bars and periods that are not time based get no levels and no signals.
        If oDP.Periodicity = enuPeriodicity.enuPeriodYearly Then
            Exit Sub
        End If

        If oDP.Period.TimeBased = False Then
            Exit Sub
        End If

        mnPrevOpenBarDaily = -1

        ' FindLastOpenDaily returns 0 both for nStartRec at or below 0 and when the open is bar 0;
        ' either way the start falls back to the session open that follows nStartRec.
        Dim nBarStart As Integer = FindLastOpenDaily(oDP, nStartRec)
        If nBarStart = 0 Then nBarStart = FindSessionOpenDaily(oDP, nStartRec)

        Dim nBarEnd As Integer

        Dim fHH As Single
        Dim fLL As Single
        Dim fC As Single

        Do
            ' End is the bar before the next session open, or the last record when no later open
            ' exists.
            nBarEnd = FindSessionEndDaily(oDP, nBarStart)
            ' Without a prior-month range (no monthly series, too little history, or a logged
            ' exception) the session gets no lines and no signals but the loop still advances.
            If GetRangeDaily(oDP, nBarStart, fHH, fLL, fC) = False Then
                GoTo NextSession
            End If

            ' Example with high 110, low 90, close 100: S1 90, S2 80, S3 70, S4 60, R1 110, R2
            ' 120, R3 130, R4 140.
            FloorPivotLevels(fHH, fLL, fC, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4)

            If bPlot = True Then

                ' Lines run from the right edge of the open bar to the left edge of the end bar,
                ' over the unclipped session, so a partly requested session still shows full
                ' lines.
                oPlot.PlotPriceLineEx(nBarStart, fS1, enuBarPos.enuBarPosRight, nBarEnd, fS1, enuBarPos.enuBarPosLeft, anColor(0), anStyle(0), anWidth(0))
                oPlot.PlotPriceLineEx(nBarStart, fS2, enuBarPos.enuBarPosRight, nBarEnd, fS2, enuBarPos.enuBarPosLeft, anColor(1), anStyle(1), anWidth(1))
                oPlot.PlotPriceLineEx(nBarStart, fS3, enuBarPos.enuBarPosRight, nBarEnd, fS3, enuBarPos.enuBarPosLeft, anColor(2), anStyle(2), anWidth(2))
                oPlot.PlotPriceLineEx(nBarStart, fS4, enuBarPos.enuBarPosRight, nBarEnd, fS4, enuBarPos.enuBarPosLeft, anColor(3), anStyle(3), anWidth(3))

                oPlot.PlotPriceLineEx(nBarStart, fR1, enuBarPos.enuBarPosRight, nBarEnd, fR1, enuBarPos.enuBarPosLeft, anColor(4), anStyle(4), anWidth(4))
                oPlot.PlotPriceLineEx(nBarStart, fR2, enuBarPos.enuBarPosRight, nBarEnd, fR2, enuBarPos.enuBarPosLeft, anColor(5), anStyle(5), anWidth(5))
                oPlot.PlotPriceLineEx(nBarStart, fR3, enuBarPos.enuBarPosRight, nBarEnd, fR3, enuBarPos.enuBarPosLeft, anColor(6), anStyle(6), anWidth(6))
                oPlot.PlotPriceLineEx(nBarStart, fR4, enuBarPos.enuBarPosRight, nBarEnd, fR4, enuBarPos.enuBarPosLeft, anColor(7), anStyle(7), anWidth(7))

            End If

            ' Clipping comes after plotting so that only bars inside nStartRec..nEndRec receive
            ' signals.
            If nBarStart < nStartRec Then nBarStart = nStartRec
            If nBarEnd > nEndRec Then nBarEnd = nEndRec

            Dim nBar As Integer
            For nBar = nBarStart To nBarEnd

                ' short
                If oDP.High(nBar) > fR1 And oDP.Close(nBar) < fR1 Then
                    oSignals.AddSignal(enuSignals.enuSignalsShort, nBar)
                ElseIf oDP.High(nBar) > fR2 And oDP.Close(nBar) < fR2 Then
                    oSignals.AddSignal(enuSignals.enuSignalsShort, nBar)
                ElseIf oDP.High(nBar) > fR3 And oDP.Close(nBar) < fR3 Then
                    oSignals.AddSignal(enuSignals.enuSignalsShort, nBar)
                ElseIf oDP.High(nBar) > fR4 And oDP.Close(nBar) < fR4 Then
                    oSignals.AddSignal(enuSignals.enuSignalsShort, nBar)

                    ' buy
                ElseIf oDP.Low(nBar) < fS1 And oDP.Close(nBar) > fS1 Then
                    oSignals.AddSignal(enuSignals.enuSignalsLong, nBar)
                ElseIf oDP.Low(nBar) < fS2 And oDP.Close(nBar) > fS2 Then
                    oSignals.AddSignal(enuSignals.enuSignalsLong, nBar)
                ElseIf oDP.Low(nBar) < fS3 And oDP.Close(nBar) > fS3 Then
                    oSignals.AddSignal(enuSignals.enuSignalsLong, nBar)
                ElseIf oDP.Low(nBar) < fS4 And oDP.Close(nBar) > fS4 Then
                    oSignals.AddSignal(enuSignals.enuSignalsLong, nBar)
                End If

            Next nBar

' The next session starts on the bar after this one's unclipped end; the loop stops once that
' passes nEndRec or the last record.
NextSession:
            mnPrevOpenBarDaily = nBarStart
            nBarStart = nBarEnd + 1

        Loop While nBarStart <= nEndRec AndAlso nBarStart < oDP.NumRec

    End Sub

    ''' <summary>
    ''' Returns the first bar of the session after the one holding nStartRec: 0 for a series of at
    ''' most one record, the last index when nStartRec is past the end, and 0 when no later bar
    ''' exists.
    ''' </summary>
    Protected Function FindSessionOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer

        If oDP.NumRec <= 1 Then
            FindSessionOpen = 0
            Exit Function
        End If

        If nStartRec < 0 Then
            nStartRec = 0
        ElseIf nStartRec >= oDP.NumRec Then
            FindSessionOpen = oDP.NumRec - 1
            Exit Function
        End If

        Dim dt As Date = oDP.Date(nStartRec)


        Select Case oDP.Periodicity
            Case enuPeriodicity.enuPeriodMinutes
                ' Intraday bars are moved to the close time of their session from the trade
                ' period.
                dt = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dt)
            Case enuPeriodicity.enuPeriodMonthly
                ' For a bar on day 15 at 10:30 this gives day 15 at midnight, then day 1, then day
                ' 1 of the next month, then one second earlier: the last second of the bar's own
                ' month.
                dt = dt.Date
                dt = dt.AddDays(-(dt.Day - 1))
                dt = dt.AddMonths(1)
                ' make sure thius always goes to end of previous session
                dt = dt.AddSeconds(-1)

            Case enuPeriodicity.enuPeriodYearly
                dt = dt.Date
                ' Same steps by year: the first day of the year, one year on, minus one second
                ' gives the last second of the bar's year.
                dt = dt.AddDays(-(dt.DayOfYear - 1))
                dt = dt.AddYears(1)
                'make sure thius always goes to end of previous session
                dt = dt.AddSeconds(-1)

        End Select

        Dim dtNext As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dt)

        Dim nBar As Integer = oDP.FindRecordByDate(dtNext)

        ' A record dated before the next open is stepped forward one bar; on the last record there
        ' is no later bar, so 0 is returned as the no-session value that FindSessionEnd maps to
        ' the last record.
        If (oDP.Date(nBar) < dtNext) Then
            If nBar = oDP.NumRec - 1 Then
                nBar = 0
            Else
                nBar = nBar + 1
            End If
        End If

        FindSessionOpen = nBar
    End Function
    ''' <summary>
    ''' Finds the bar at the open of the period holding nStartRec; returns 0 for a series of at most
    ''' one record or for nStartRec at or below 0, and pins a start past the end to the last record.
    ''' </summary>
    Protected Function FindLastOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer

        If oDP.NumRec <= 1 Then
            FindLastOpen = 0
            Exit Function
        ElseIf nStartRec <= 0 Then
            FindLastOpen = 0
            Exit Function
        ElseIf nStartRec >= oDP.NumRec Then
            nStartRec = oDP.NumRec - 1
        End If

        Dim dt As Date = oDP.Date(nStartRec)

        Select Case oDP.Periodicity

            Case enuPeriodicity.enuPeriodMonthly
                ' Unlike FindSessionOpen the time of day is kept; only the day moves to the 1st
                ' before MakeOpenDate sets the open time.
                dt = dt.AddDays(-(dt.Day - 1))

            Case enuPeriodicity.enuPeriodYearly
                dt = dt.AddDays(-(dt.DayOfYear - 1))

        End Select

        dt = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dt)

        Dim dtNext As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dt)

        Dim nBar As Integer = oDP.FindRecordByDate(dt)

        ' A result of -1 becomes bar 0, and a record dated before the open means the open is the
        ' following bar.
        If nBar < 0 OrElse dt > oDP.Date(nBar) Then
            nBar = nBar + 1
        End If

        FindLastOpen = nBar

    End Function
    ''' <summary>
    ''' Example: if the next open is bar 42 the session ends at bar 41.
    ''' </summary>
    Protected Function FindSessionEnd(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer

        Dim nBar As Integer
        nBar = FindSessionOpen(oDP, nStartRec)

        ' Hmm, what is logical here?
        ' An opening bar at zero has no end at all
        ' An opening at numrec-1 is open [latest bar]
        If nBar = 0 Then
            'EndOfLastSession
            nBar = oDP.NumRec - 1
        Else
            nBar = nBar - 1
        End If

        Return nBar

    End Function

    ''' <summary>
    ''' Returns the highest high and lowest low over mnPrevOpenBar through the bar before nStartBar,
    ''' plus that bar's close. With mnPrevOpenBar 10 and nStartBar 21 the arrays hold bars 10 to 20,
    ''' eleven values, since a VB array bound is inclusive.
    ''' </summary>
    Protected Function GetRange(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean

        ' bar to end on (will be subtracted)
        nStartBar = nStartBar - 1

        If nStartBar < 0 Then
            GetRange = False
            Exit Function
        ElseIf mnPrevOpenBar < 0 Then
            GetRange = False
            Exit Function
        End If

        fClose = oDP.Close(nStartBar)

        Dim afHigh(nStartBar - mnPrevOpenBar) As Single
        Dim afLow(nStartBar - mnPrevOpenBar) As Single

        ' copy the data over
        Array.Copy(oDP.ArrHigh, mnPrevOpenBar, afHigh, 0, afHigh.Length)
        Array.Copy(oDP.ArrLow, mnPrevOpenBar, afLow, 0, afLow.Length)

        ' sort arrays
        Array.Sort(afHigh)
        Array.Sort(afLow)

        ' Length is zero when the end bar is exactly one below mnPrevOpenBar, the upper bound then
        ' being -1.
        If afHigh.Length = 0 Then
            GetRange = False
            Exit Function
        End If

        ' set these practical entries
        fHighestHigh = afHigh(afHigh.Length - 1)
        fLowestLow = afLow(0)

        GetRange = True

    End Function
    ''' <summary>
    ''' Same search as FindSessionOpen, except that a filtered exception is logged and 0 is
    ''' returned.
    ''' </summary>
    Public Function FindSessionOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer

        Dim sCodeLine As String = String.Empty
        Try

            If oDP.NumRec <= 1 Then
                FindSessionOpenDaily = 0
                Exit Function
            End If

            If nStartRec < 0 Then
                nStartRec = 0
            ElseIf nStartRec >= oDP.NumRec Then
                FindSessionOpenDaily = oDP.NumRec - 1
                Exit Function
            End If

            Dim dt As Date = oDP.Date(nStartRec)


            Select Case oDP.Periodicity
                Case enuPeriodicity.enuPeriodMinutes
                    dt = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dt)
                Case enuPeriodicity.enuPeriodMonthly
                    dt = dt.Date
                    dt = dt.AddDays(-(dt.Day - 1))
                    dt = dt.AddMonths(1)
                    ' make sure thius always goes to end of previous session
                    dt = dt.AddSeconds(-1)

                Case enuPeriodicity.enuPeriodYearly
                    dt = dt.Date
                    dt = dt.AddDays(-(dt.DayOfYear - 1))
                    dt = dt.AddYears(1)
                    'make sure thius always goes to end of previous session
                    dt = dt.AddSeconds(-1)

            End Select

            Dim dtNext As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dt)

            Dim nBar As Integer = oDP.FindRecordByDate(dtNext)

            If (oDP.Date(nBar) < dtNext) Then
                If nBar = oDP.NumRec - 1 Then
                    nBar = 0
                Else
                    nBar = nBar + 1
                End If
            End If

            FindSessionOpenDaily = nBar

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCodeLine)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCodeLine, False)
        End Try
    End Function
    ''' <summary>
    ''' Same search as FindLastOpen, with no exception handling.
    ''' </summary>
    Friend Function FindLastOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer

        If oDP.NumRec <= 1 Then
            FindLastOpenDaily = 0
            Exit Function
        ElseIf nStartRec <= 0 Then
            FindLastOpenDaily = 0
            Exit Function
        ElseIf nStartRec >= oDP.NumRec Then
            nStartRec = oDP.NumRec - 1
        End If

        Dim dt As Date = oDP.Date(nStartRec)

        Select Case oDP.Periodicity

            Case enuPeriodicity.enuPeriodMonthly
                dt = dt.AddDays(-(dt.Day - 1))

            Case enuPeriodicity.enuPeriodYearly
                dt = dt.AddDays(-(dt.DayOfYear - 1))

        End Select

        dt = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dt)

        Dim dtNext As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dt)

        Dim nBar As Integer = oDP.FindRecordByDate(dt)

        If nBar < 0 OrElse dt > oDP.Date(nBar) Then
            nBar = nBar + 1
        End If

        FindLastOpenDaily = nBar

    End Function
    ''' <summary>
    ''' A filtered exception is logged and the function returns 0.
    ''' </summary>
    Public Function FindSessionEndDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer) As Integer

        Dim sCodeLine As String = String.Empty
        Try
            Dim nBar As Integer
            ' Same mapping as FindSessionEnd: the bar before the next open, or the last record
            ' when FindSessionOpen gives 0.
            nBar = FindSessionOpen(oDP, nStartBar)

            ' Hmm, what is logical here?
            ' An opening bar at zero has no end at all
            If nBar = 0 Then
                'EndOfLastSession
                nBar = oDP.NumRec - 1
            Else
                nBar = nBar - 1
            End If

            Return nBar

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCodeLine)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCodeLine, False)
        End Try
    End Function
    ''' <summary>
    ''' Reads the range from a monthly series that GetDP provides, not from oDP itself. Returns
    ''' False when that series is missing, the bar date is the default Date, or the monthly records
    ''' for the previous month cannot be located; after a logged exception it also returns False,
    ''' the function's default.
    ''' </summary>
    Public Function GetRangeDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean

        Dim sCodeLine As String = String.Empty
        Try

            Dim dtLastPeriod As DateTime
            Dim dtPriorStart As DateTime

            Dim dpLastMonth As CNSDPBase = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodMonthly, 1)
            Dim nPositionStart As DateTime = oDP.Date(nStartBar)

            dtLastPeriod = nPositionStart.Date

            If dtLastPeriod = Nothing OrElse dpLastMonth Is Nothing Then
                Return False
            End If

            ' For a bar on day 15 of month M, dtLastPeriod becomes day 1 of M and dtPriorStart day
            ' 1 of M-1; after the one-second steps they are the last second of M-1 and of M-2.
            dtLastPeriod = dtLastPeriod.AddDays(-(dtLastPeriod.Day - 1))
            dtPriorStart = dtLastPeriod.AddMonths(-1)

            dtLastPeriod = dtLastPeriod.AddSeconds(-1)

            ' get bars start and end for period
            dtPriorStart = dtPriorStart.AddSeconds(-1)

            nStartBar = dpLastMonth.FindRecordByDate(dtLastPeriod)
            ' End bar is the bar before the open that follows the record found for the end of M-1;
            ' an open of 0 leaves -1 and aborts.
            nStartBar = FindSessionOpen(dpLastMonth, nStartBar) - 1

            If nStartBar < 0 Then
                Return False
            End If

            Dim nPriorEnd As Integer = dpLastMonth.FindRecordByDate(dtPriorStart)

            If nPriorEnd < 0 Then
                Return False
            End If

            ' Start bar is the session open that follows the record found for the end of M-2.
            Dim nPriorStart As Integer = FindSessionOpen(dpLastMonth, nPriorEnd)


            fClose = dpLastMonth.Close(nStartBar)


            ' Bounds are inclusive, so the copy spans nPriorStart to nStartBar, nStartBar -
            ' nPriorStart + 1 values.
            Dim afHigh(nStartBar - nPriorStart) As Single
            Dim afLow(nStartBar - nPriorStart) As Single

            ' copy the data over
            Array.Copy(dpLastMonth.ArrHigh, nPriorStart, afHigh, 0, afHigh.Length)
            Array.Copy(dpLastMonth.ArrLow, nPriorStart, afLow, 0, afLow.Length)

            ' sort arrays
            Array.Sort(afHigh)
            Array.Sort(afLow)

            ' Zero length occurs when nStartBar is exactly one below nPriorStart.
            If afHigh.Length = 0 Then
                Return False
            End If

            ' set these practical entries
            fHighestHigh = afHigh(afHigh.Length - 1)
            fLowestLow = afLow(0)

            GetRangeDaily = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCodeLine)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCodeLine, False)
        End Try
    End Function

    ''' <summary>
    ''' Also returns the pivot fP and the central band fB, fT with fB not above fT. For high 110,
    ''' low 90, close 100: fP 100, R1 110, S1 90, R2 120, S2 80, R3 130, S3 70, R4 140, S4 60, fB
    ''' and fT both 100.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                                   ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, _
                                   ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, _
                                   ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)

        ' standard pivot
        fP = (fHigh + fLow + fClose) / 3

        ' central pivots
        fB = (fHigh + fLow) / 2
        ' fT mirrors fB about fP, so with fP 101 and fB 100 it is 102; a close below the midpoint
        ' puts fT under fB, which the swap corrects.
        fT = fP - fB + fP

        ' swap to ensure accending
        If fB > fT Then
            Dim fSwap As Single = fT
            fT = fB
            fB = fSwap
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        ' Because R1 - S1 equals high - low, R2 is fP plus the range and S2 fP minus it.
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))
        ' R4 and S4 extend R3 and S3 outward by the R1-to-R2 and S2-to-S1 spacings.
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)


    End Sub

    ''' <summary>
    ''' Three levels each side, from the same formulas as the other overloads.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                                   ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, _
                                   ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)

        ' standard pivot
        Dim fP As Single = (fHigh + fLow + fClose) / 3

        ' central pivots
        Dim fB As Single = (fHigh + fLow) / 2
        Dim fT As Single = fP - fB + fP

        ' swap to ensure accending
        If fB > fT Then
            Dim fSwap As Single = fT
            fT = fB
            fB = fSwap
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))

    End Sub

    ''' <summary>
    ''' The overload RunSignals uses; its eight outputs match the levels of the fourteen-argument
    ''' version.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                                   ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, _
                                   ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)

        ' standard pivot
        Dim fP As Single = (fHigh + fLow + fClose) / 3

        ' central pivots
        Dim fB As Single = (fHigh + fLow) / 2
        Dim fT As Single = fP - fB + fP

        ' swap to ensure accending
        If fB > fT Then
            Dim fSwap As Single = fT
            fT = fB
            fB = fSwap
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)

    End Sub

    ''' <summary>
    ''' Two levels each side plus fP, fB and fT, from the same formulas as the other overloads.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                                   ByRef fR1 As Single, ByRef fR2 As Single, _
                                   ByRef fS1 As Single, ByRef fS2 As Single, _
                                   ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)

        ' standard pivot
        fP = (fHigh + fLow + fClose) / 3

        ' central pivots
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        ' swap to ensure accending
        If fB > fT Then
            Dim fSwap As Single = fT
            fT = fB
            fB = fSwap
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        Dim fR3 As Single = (2 * (fP - fLow)) + fHigh
        Dim fS3 As Single = fLow - (2 * (fHigh - fP))


    End Sub
End Class
