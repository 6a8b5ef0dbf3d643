Option Explicit On
Option Strict On

Imports EldeLin

Public Module modCommon
    ''' <summary>
    ''' A group of monitored levels that lie within a cushion of each other. Level is their average
    ''' and ConfirmedRec the boundary bar where the group was formed. EndRec is the StartRec of the
    ''' most recent level merged in, and Cushion the widest cushion seen. TouchCount is the number
    ''' of levels merged. ExpirationCounter is the smallest counter among them, raised by one at
    ''' each boundary until it passes the expiry limit.
    ''' </summary>
    Private Class ConfluenceLevel
        Public StartRec As Integer
        Public EndRec As Integer
        Public ConfirmedRec As Integer
        Public Level As Single
        Public ExpirationCounter As Integer
        Public Cushion As Single
        Public TouchCount As Integer
    End Class

    ''' <summary>
    ''' One level taken from one session. StartRec is the boundary bar where it was added, and
    ''' EndRec stays 0 until the next boundary sets it. ExpirationCounter counts later boundaries,
    ''' and Cushion is the distance within which another level counts as the same price.
    ''' </summary>
    Private Class MonitoredLevel
        Public StartRec As Integer
        Public EndRec As Integer
        Public Level As Single
        Public ExpirationCounter As Integer
        Public Cushion As Single
    End Class

    ''' <summary>
    ''' Upper bound reported by UpdateUpperLowerLevels when no confirmed confluence level lies above
    ''' the close; the lower bound's counterpart in that case is 0.
    ''' </summary>
    Const LargestSingle As Single = 10000000
    ''' <summary>
    ''' First month of each quarter, indexed by the quarter number 0 to 3 that BoundaryCrossed
    ''' computes.
    ''' </summary>
    Private anQuarterStartMonth() As Integer = {1, 4, 7, 10}

    '
    'returns true if boundary was crossed
    '
    Public Function BoundaryCrossed(ByVal adDate() As Date, ByVal nRec As Integer, _
                                    ByVal nPeriodicity As enuPeriodicity, _
                                    ByVal nBoundary As enuMoneyZoneBoundaries, _
                                    ByVal nStartRec As Integer) As Boolean
        ' Compares bar nRec with bar nRec - 1, so nRec must be at least 1. nStartRec matters only
        ' for quarterly boundaries: its sign picks the test, and its absolute value is the record
        ' whose month gives the reference quarter. Boundary values not handled below return False.
        Dim nQuarter As Integer
        Dim bQuarterCrossed As Boolean

        If nBoundary = enuMoneyZoneBoundaries.enuDefault Then
            If nPeriodicity < enuPeriodicity.enuPeriodDaily Then
                ' On intraday data a new day is seen only as the hour going down, for example 16:00
                ' followed by 09:30. Bars on different days with the same or a later hour do not
                ' count.
                BoundaryCrossed = CBool(adDate(nRec).Hour < adDate(nRec - 1).Hour)
            Else
                ' On daily and longer bars the same test on the day of the month marks a new month,
                ' for example the 30th followed by the 2nd.
                BoundaryCrossed = CBool(adDate(nRec).Day < adDate(nRec - 1).Day)
            End If
        Else
            Select Case nBoundary
                Case enuMoneyZoneBoundaries.enuWeekly
                    ' A new week starts when the calendar date changes and either the new bar is a
                    ' Monday or the old bar was a Friday. Friday to Monday counts, and so does
                    ' Friday to a Tuesday after a holiday. Monday to Tuesday does not, and
                    ' intraday bars within one date never do because the dates match.
                    BoundaryCrossed = (adDate(nRec).Date <> adDate(nRec - 1).Date) _
                        AndAlso ((adDate(nRec).DayOfWeek = DayOfWeek.Monday) _
                        OrElse (adDate(nRec - 1).DayOfWeek = DayOfWeek.Friday))

                Case enuMoneyZoneBoundaries.enuMonthly
                    ' Same day-of-month test as the default daily case. On intraday bars it fires
                    ' only at the first bar of a new month, since the day is unchanged within a
                    ' day.
                    BoundaryCrossed = CBool(adDate(nRec).Day < adDate(nRec - 1).Day)

                Case enuMoneyZoneBoundaries.enuQuartly
                    ' A negative nStartRec selects the backward test on the previous bar; zero or
                    ' positive selects the forward test on the current bar.
                    If nStartRec < 0 Then
                        bQuarterCrossed = True
                    End If
                    ' Dividing by 3.1 instead of 3 keeps the last month of each quarter in that
                    ' quarter. Month 3 gives Floor(0.97) = 0, month 4 gives Floor(1.29) = 1, month
                    ' 9 gives 2, and month 12 gives Floor(3.87) = 3.
                    nQuarter = CInt(Math.Floor(adDate(Math.Abs(nStartRec)).Month / 3.1))
                    If bQuarterCrossed Then
                        ' Backward test: crossed when the previous bar lies in the month just
                        ' before the reference quarter starts, which is month 12 for the first
                        ' quarter. With a reference bar in May (quarter 1, starting month 4), a
                        ' previous bar in March returns True.
                        If nQuarter = 0 Then
                            'start of year
                            If adDate(nRec - 1).Month = 12 Then
                                BoundaryCrossed = True
                                Exit Function
                            End If
                        ElseIf adDate(nRec - 1).Month = anQuarterStartMonth(nQuarter) - 1 Then
                            BoundaryCrossed = True
                            Exit Function
                        End If
                    Else
                        ' Forward test: crossed when the current bar is in the first month of the
                        ' quarter after the reference one, wrapping from quarter 3 to January.
                        ' With a reference bar in February, any current bar in April returns True.
                        ' Only the month is compared, so every bar of that month passes, not just
                        ' its first.
                        If nQuarter = anQuarterStartMonth.Length - 1 Then
                            'end of year
                            If adDate(nRec).Month = anQuarterStartMonth(0) Then
                                BoundaryCrossed = True
                                Exit Function
                            End If
                        ElseIf adDate(nRec).Month = anQuarterStartMonth(nQuarter + 1) Then
                            BoundaryCrossed = True
                            Exit Function
                        End If
                    End If
                    ' Neither quarter test matched.
                    BoundaryCrossed = False
            End Select
        End If
    End Function

    '
    'nStartRec = start rec for money zone volume profile calc
    'nEndRec = last rec for volume profile calc
    'if the shift goes onto the next day, the profile stops at that point
    'and calculates profile of prior day
    '
    Public Sub PlotVolumeProfile(ByVal oDP As CNSDPBase, _
                                  ByVal oPlot As CSystemPlotExBase, _
                                  ByVal oIndicators As CIndicatorLibBase, _
                                  ByVal fTPOIncrement As Single, _
                                  ByVal nUnit As enuMoneyZoneUnit, _
                                  ByVal nLookback As Integer, _
                                  ByVal nNumHistograms As Integer, _
                                  ByVal nLineColor As Integer, _
                                  ByVal nLineStyle As enuLineStyle, _
                                  ByVal nWidth As Short, _
                                  ByVal bDeveloping As Boolean, _
                                  ByVal nBoundary As enuMoneyZoneBoundaries)
        ' Draws each session's volume-at-price distribution as horizontal lines starting at the
        ' session's boundary bar, up to nNumHistograms sessions. It walks from the last bar
        ' backwards, so the most recent sessions are drawn first. In developing mode only the
        ' current, unfinished session is drawn.
        Dim nRec As Integer
        Dim nEndRec As Integer
        ' Historical mode passed to the range lookup; it is chosen once below and used for every
        ' session.
        Dim nDeveloping As enuMoneyZoneHistorical
        Dim nStartRec As Integer
        Dim i As Integer
        Dim adMoneyZoneLevels() As Single
        Dim afVolume() As Single
        Dim fMaxVolume As Single
        Dim nMaxVolumeLevel As Integer
        Dim fTotalVolume As Single
        Dim nLengthCur As Integer
        Dim nEndAllRec As Integer
        Dim adDate() As Date
        Dim nLastRec As Integer
        Dim nCurRec As Integer
        Dim nPlotEndRec As Integer
        Dim nHistogramCount As Integer

        nEndAllRec = oDP.NumRec - 1
        ' With zero histograms requested there is nothing to draw, and the exit comes before any
        ' buffer is allocated.
        If nNumHistograms = 0 Then Exit Sub
        ' Buffers sized to the bar count and handed to the library scale and volume calls, which
        ' fill them for each range.
        ReDim adMoneyZoneLevels(nEndAllRec)
        ReDim afVolume(nEndAllRec)
        adDate = oDP.ArrDate
        If bDeveloping Then
            'Preserve the historical lookback
            nDeveloping = CType(IIf(nLookback = 0, enuMoneyZoneHistorical.enuHistorical, enuMoneyZoneHistorical.enuAll), enuMoneyZoneHistorical)
            'it is possible that the longer lookback for the developing
            'covers the entire day, then use full day lookback
            For i = nEndAllRec - 1 To 1 Step -1
                ' Scans back from the second-to-last bar for the latest boundary. When the loop
                ' stops, nLastRec is the first bar of the current session, or 1 if no boundary is
                ' found, and nLengthCur is the bar count from there to the last bar. These set the
                ' start and room for the developing histogram. The -1 start argument puts
                ' quarterly tests in backward mode with bar 1 as the reference.
                nLastRec = i
                nLengthCur = nEndAllRec - nLastRec
                'see if boundary was crossed
                If BoundaryCrossed(adDate, i, oDP.Periodicity, nBoundary, -1) Then Exit For
            Next
        Else
            ' Non-developing mode leaves nLastRec at 0 here; the loop below sets it per session.
            nDeveloping = enuMoneyZoneHistorical.enuCurrent
        End If
        ' Backward walk over all bars: a session is processed at each boundary, and in developing
        ' mode also at the last bar, where the single developing histogram is drawn. The quarterly
        ' start argument is negative, so BoundaryCrossed uses its backward test. Its reference is
        ' the last bar before any session is found, and afterwards the bar before the previous
        ' session's start.
        For nRec = nEndAllRec To 1 Step -1
            If BoundaryCrossed(adDate, nRec, oDP.Periodicity, nBoundary, CInt(IIf(nLastRec = 0, -nEndAllRec, -(nLastRec - 1)))) _
                OrElse (bDeveloping AndAlso nRec = nEndAllRec) Then
                'date transition
                oIndicators.indDetermineMoneyZoneRecordRange2(CType(oDP, COTDPBase), nLookback, nDeveloping, nRec + 1, nBoundary, nStartRec, nEndRec)
                ' The library returns the bars the profile is built from, for the range tied to
                ' nRec + 1. A reversed or negative range skips this boundary with nothing drawn.
                If nStartRec > nEndRec OrElse nStartRec < 0 OrElse nEndRec < 0 Then
                    'end of day?
                Else
                    'see if we have a prior day
                    If (Not bDeveloping) Then
                        ' Measures how many bars the session after nRec spans by scanning forward
                        ' to the next boundary. With no later boundary, nLengthCur ends as the
                        ' count to the last bar. If nRec is the last bar the loop does not run and
                        ' nLengthCur keeps its earlier value. The forward quarterly test uses nRec
                        ' + 1 as its reference.
                        For nCurRec = nRec + 1 To oDP.NumRec - 1
                            nLengthCur = nCurRec - nRec
                            If BoundaryCrossed(adDate, nCurRec, oDP.Periodicity, nBoundary, nRec + 1) Then
                                Exit For
                            End If
                        Next
                        ' Histogram lines for this session start at its boundary bar.
                        nLastRec = nRec
                    End If
                    ' Sessions of three bars or fewer are skipped. In developing mode only the
                    ' pass at the last bar draws, using nLastRec and nLengthCur from the scan
                    ' above.
                    If nLengthCur > 3 AndAlso CBool(IIf(bDeveloping, nRec = nEndAllRec, True)) Then
                        ' Both library calls must return True. afVolume is then read entry by
                        ' entry alongside adMoneyZoneLevels and divided by fTotalVolume.
                        If oIndicators.indMoneyZoneScale(oDP, nStartRec, nEndRec, fTPOIncrement, nUnit, adMoneyZoneLevels) = True Then
                            If oIndicators.indMoneyZoneVolumeData(oDP, nStartRec, nEndRec, adMoneyZoneLevels,
                                    afVolume, fMaxVolume, nMaxVolumeLevel, fTotalVolume) = True Then
                                ' A zero total would divide by zero in the length formula, so such
                                ' ranges draw nothing and do not count toward nNumHistograms.
                                If fTotalVolume > 0 Then
                                    For i = 0 To adMoneyZoneLevels.Length - 1
                                        ' Each line's length is the level's share of the range
                                        ' volume times half the session length, capped at the last
                                        ' bar. Example: 500 of 2,000 total volume with nLengthCur
                                        ' 40 gives 500 / 2000 / 2 * 40 = 5 bars. A level holding
                                        ' all the volume would reach halfway across the session.
                                        nPlotEndRec = Math.Min(nLastRec + CInt(afVolume(i) / fTotalVolume / 2 * nLengthCur), oDP.NumRec - 1)
                                        oPlot.PlotPriceLine(nLastRec, adMoneyZoneLevels(i), nPlotEndRec, adMoneyZoneLevels(i), nLineColor, nLineStyle, nWidth)
                                    Next
                                    ' Developing mode draws exactly one histogram.
                                    If bDeveloping Then Exit For
                                    nHistogramCount += 1
                                    ' Stops once the requested number of sessions has been drawn,
                                    ' counting only sessions that produced lines.
                                    If nHistogramCount >= nNumHistograms Then Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    Public Sub AddPlotLine(ByVal nStartRec As Integer, _
                           ByVal nEndRec As Integer, _
                           ByVal fValue As Single, _
                           ByRef afX(,) As Single, _
                           ByRef afY(,) As Single, _
                           ByRef anBox() As Integer, _
                           ByRef anNumPoints() As Integer, _
                           ByRef anStyleIndex() As Short, _
                           ByRef anLineColor() As Integer, _
                           ByRef anLineStyle() As enuLineStyle, _
                           ByRef anLineWidth() As Short, _
                           ByRef nLineIndex As Integer, _
                           ByVal nLineColor As Integer, _
                           ByVal nLineStyle As enuLineStyle, _
                           ByVal nLineWidth As Short, _
                           ByVal nNumLevels As Integer)
        ' Appends one horizontal segment, with both y values equal to fValue, from nStartRec to
        ' nEndRec to the parallel arrays later passed to PlotPriceMultiPolyLine. nLineIndex is the
        ' caller's count of filled slots and must start at 0 for each line set. The arrays hold at
        ' most nNumLevels segments of two points each.
        Dim i As Integer
        Dim nIndex As Integer

        ' A count of 0 allocates every array afresh, so any array passed in is replaced. Arrays
        ' shared between line sets are reset by each set's first call.
        If nLineIndex = 0 Then
            ReDim afX(nNumLevels - 1, 1)
            ReDim afY(nNumLevels - 1, 1)
            ReDim anBox(nNumLevels - 1)
            ReDim anNumPoints(nNumLevels - 1)
            ReDim anStyleIndex(nNumLevels - 1)
            ReDim anLineColor(nNumLevels - 1)
            ReDim anLineStyle(nNumLevels - 1)
            ReDim anLineWidth(nNumLevels - 1)
        End If
        ' Once every slot is filled, the coordinates shift down one place, dropping the oldest
        ' line, and the new line goes into the last slot. Only the coordinates shift; the
        ' attribute slots stay where they are. Example: with nNumLevels 100, the 100th call and
        ' every later one writes slot 99.
        If nLineIndex >= nNumLevels Then
            'drop the oldest line
            nIndex = nNumLevels - 1
            For i = 1 To nIndex
                afX(i - 1, 0) = afX(i, 0)
                afX(i - 1, 1) = afX(i, 1)
                afY(i - 1, 0) = afY(i, 0)
                afY(i - 1, 1) = afY(i, 1)
            Next
        Else
            nIndex = nLineIndex
        End If
        ' With nNumLevels 0, nIndex is -1 and nothing is written.
        If nIndex >= 0 Then
            afX(nIndex, 0) = nStartRec
            afX(nIndex, 1) = nEndRec
            afY(nIndex, 0) = fValue
            afY(nIndex, 1) = fValue
            If Not anBox Is Nothing Then anBox(nIndex) = 0
            anNumPoints(nIndex) = 2
            ' Each segment gets its own style index, equal to its slot.
            If Not anStyleIndex Is Nothing Then anStyleIndex(nIndex) = CShort(nIndex)
            If Not anLineColor Is Nothing Then anLineColor(nIndex) = nLineColor
            If Not anLineStyle Is Nothing Then anLineStyle(nIndex) = nLineStyle
            If Not anLineWidth Is Nothing Then anLineWidth(nIndex) = nLineWidth
            ' The count stops at nNumLevels: with 100 slots it rises from 0 to 100 and then stays
            ' there, which sends every later call into the shifting branch.
            If nLineIndex <= nNumLevels - 1 Then nLineIndex += 1
        End If
    End Sub

    Public Sub RunSystemSignal(ByVal bLong As Boolean, _
                               ByVal afMoneyZoneLevels() As Single, _
                               ByVal oDP As CNSDPBase, _
                               ByVal oSignals As CSignalsBase, _
                               ByVal oPlot As IOTSystemPlot, _
                               ByVal bPlot As Boolean, _
                               ByVal fCushionSize As Single, _
                               ByVal fTriggerDistance As Single, _
                               ByVal fAnchorSize As Single, _
                               ByVal nAnchorLookback As Integer, _
                               ByVal nTriggerTime As Integer, _
                               ByVal nATRPeriod As Integer, _
                               ByVal nLineColor As Integer, _
                               ByVal bBreakOutSystem As Boolean, _
                               ByVal fARMLevel As Single, _
                               ByVal bReversalSystem As Boolean)
        ' Emits long or short signals from a per-bar level series. Consecutive bars with the same
        ' non-zero value form one level run, which TestMoneyZoneLevel tests over its own bars.
        ' Each signal found is added at its bar's close. When bPlot is set, the ARM line of every
        ' run and the cushion and trigger lines of each signal are queued and drawn at the end.
        Dim afARMX(,) As Single
        Dim afCushionX(,) As Single
        Dim afTriggerX(,) As Single
        Dim afARMY(,) As Single
        Dim afCushionY(,) As Single
        Dim afTriggerY(,) As Single
        Dim anLineColor() As Integer
        Dim anTriggerLineColor() As Integer
        Dim anBox() As Integer
        Dim anTriggerBox() As Integer
        Dim anLineStyle() As enuLineStyle
        Dim anTriggerLineStyle() As enuLineStyle
        Dim anLineWidth() As Short
        Dim anTriggerLineWidth() As Short
        Dim anARMNumPoints() As Integer
        Dim anCushionNumPoints() As Integer
        Dim anTriggerNumPoints() As Integer
        Dim anStyleIndex() As Short
        Dim anTriggerStyleIndex() As Short
        Dim fARMValue As Single
        Dim nARMLineIndex As Integer
        Dim nCushionLineIndex As Integer
        Dim nTriggerLineIndex As Integer
        Dim anARMRec() As Integer = Nothing
        Dim anSignalRec() As Integer = Nothing
        Dim afCushionValue() As Single = Nothing
        Dim afTrigger() As Single = Nothing
        Dim fLevel As Single
        Dim i As Integer
        Dim nRec As Integer
        Dim nEndRec As Integer
        Dim nStartRec As Integer
        ' Each of the three line sets keeps at most 100 segments; AddPlotLine drops older ones.
        Dim nNumLevels As Integer = 100

        ' Leading zero values mean no level yet: while fLevel is 0, the run start keeps moving to
        ' the current bar. Example: values 0, 0, 5, 5, 5, 7, 7 give a run of 5 over bars 2 to 4,
        ' tested when bar 5 changes the value. The run of 7 over bars 5 and 6 is tested after the
        ' loop.
        fLevel = afMoneyZoneLevels(0)
        nStartRec = 0
        For nRec = 1 To afMoneyZoneLevels.Length - 1
            If fLevel = 0 Then
                fLevel = afMoneyZoneLevels(nRec)
                nStartRec = nRec
            ElseIf fLevel <> afMoneyZoneLevels(nRec) Then
                'level changed, test the previous level
                nEndRec = nRec - 1
                ' On True the four output arrays hold one entry per signal and all have the same
                ' length.
                If TestMoneyZoneLevel(bLong, fLevel, oDP, fCushionSize, fTriggerDistance, fAnchorSize, nAnchorLookback, nTriggerTime, nATRPeriod, bBreakOutSystem, fARMLevel, nStartRec, nEndRec, anARMRec, anSignalRec, afTrigger, afCushionValue, fARMValue, bReversalSystem) Then
                    For i = 0 To anARMRec.Length - 1
                        If bLong Then
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, anSignalRec(i), oDP.Close(anSignalRec(i)), enuPCDChartZone.enuChartZonePricePlot)
                        Else
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, anSignalRec(i), oDP.Close(anSignalRec(i)), enuPCDChartZone.enuChartZonePricePlot)
                        End If
                        ' Cushion and trigger lines span from the ARM bar to the signal bar, at
                        ' the prices TestMoneyZoneLevel computed.
                        If bPlot Then
                            AddPlotLine(anARMRec(i), anSignalRec(i), afCushionValue(i), afCushionX, afCushionY, anBox, anCushionNumPoints, anStyleIndex, anLineColor, anLineStyle, anLineWidth, nCushionLineIndex, nLineColor, enuLineStyle.enuLineStyleDashDotDot, 1, nNumLevels)
                            AddPlotLine(anARMRec(i), anSignalRec(i), afTrigger(i), afTriggerX, afTriggerY, anTriggerBox, anTriggerNumPoints, anTriggerStyleIndex, anTriggerLineColor, anTriggerLineStyle, anTriggerLineWidth, nTriggerLineIndex, nLineColor, enuLineStyle.enuLineStyleDash, 1, nNumLevels)
                        End If
                    Next
                End If
                ' The ARM line is drawn for every run, signal or not, from the bar before the run
                ' to its end, at the last ARM value TestMoneyZoneLevel computed for it.
                If bPlot Then AddPlotLine(nStartRec - 1, nEndRec, fARMValue, afARMX, afARMY, anBox, anARMNumPoints, anStyleIndex, anLineColor, anLineStyle, anLineWidth, nARMLineIndex, nLineColor, enuLineStyle.enuLineStyleDashDotDot, 1, nNumLevels)
                fLevel = afMoneyZoneLevels(nRec)
                nStartRec = nRec
            End If
        Next

        'test the last level
        nEndRec = afMoneyZoneLevels.Length - 1
        ' The loop tests a run only when the value changes, so the final run is tested here. If
        ' every value was zero, this tests level 0 over the last bar alone.
        If TestMoneyZoneLevel(bLong, fLevel, oDP, fCushionSize, fTriggerDistance, fAnchorSize, nAnchorLookback, nTriggerTime, nATRPeriod, bBreakOutSystem, fARMLevel, nStartRec, nEndRec, anARMRec, anSignalRec, afTrigger, afCushionValue, fARMValue, bReversalSystem) Then
            For i = 0 To anARMRec.Length - 1
                If bLong Then
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, anSignalRec(i), oDP.Close(anSignalRec(i)), enuPCDChartZone.enuChartZonePricePlot)
                Else
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, anSignalRec(i), oDP.Close(anSignalRec(i)), enuPCDChartZone.enuChartZonePricePlot)
                End If
                If bPlot Then
                    AddPlotLine(anARMRec(i), anSignalRec(i), afCushionValue(i), afCushionX, afCushionY, anBox, anCushionNumPoints, anStyleIndex, anLineColor, anLineStyle, anLineWidth, nCushionLineIndex, nLineColor, enuLineStyle.enuLineStyleDashDotDot, 1, nNumLevels)
                    AddPlotLine(anARMRec(i), anSignalRec(i), afTrigger(i), afTriggerX, afTriggerY, anTriggerBox, anTriggerNumPoints, anTriggerStyleIndex, anTriggerLineColor, anTriggerLineStyle, anTriggerLineWidth, nTriggerLineIndex, nLineColor, enuLineStyle.enuLineStyleDash, 1, nNumLevels)
                End If
            Next
        End If
        If bPlot Then
            AddPlotLine(nStartRec - 1, nEndRec, fARMValue, afARMX, afARMY, anBox, anARMNumPoints, anStyleIndex, anLineColor, anLineStyle, anLineWidth, nARMLineIndex, nLineColor, enuLineStyle.enuLineStyleDashDotDot, 1, nNumLevels)
            ' The ARM set always has at least one segment by now. The other two sets are drawn
            ' only when some signal produced lines.
            oPlot.PlotPriceMultiPolyLine(afARMX, afARMY, anBox, anARMNumPoints, anStyleIndex, nARMLineIndex, anLineColor, anLineStyle, anLineWidth)
            If nCushionLineIndex > 0 Then oPlot.PlotPriceMultiPolyLine(afCushionX, afCushionY, anBox, anCushionNumPoints, anStyleIndex, nCushionLineIndex, anLineColor, anLineStyle, anLineWidth)
            If nTriggerLineIndex > 0 Then oPlot.PlotPriceMultiPolyLine(afTriggerX, afTriggerY, anTriggerBox, anTriggerNumPoints, anTriggerStyleIndex, nTriggerLineIndex, anTriggerLineColor, anTriggerLineStyle, anTriggerLineWidth)
        End If
    End Sub

    Friend Function TestMoneyZoneLevel(ByVal bLong As Boolean, _
                                     ByVal fMoneyZoneLevel As Single, _
                                     ByVal oDP As CNSDPBase, _
                                     ByVal fCushionSize As Single, _
                                     ByVal fTriggerDistance As Single, _
                                     ByVal fAnchorSize As Single, _
                                     ByVal nAnchorLookback As Integer, _
                                     ByVal nTriggerTime As Integer, _
                                     ByVal nATRPeriod As Integer, _
                                     ByVal bBreakOutSystem As Boolean, _
                                     ByVal fARMLevel As Single, _
                                     ByVal nStartRec As Integer, _
                                     ByVal nEndRec As Integer, _
                                     ByRef anARMRec() As Integer, _
                                     ByRef anSignalRec() As Integer, _
                                     ByRef afTrigger() As Single, _
                                     ByRef afCushionValue() As Single, _
                                     ByRef fARMValue As Single, _
                                     ByVal bReversalSystem As Boolean) As Boolean
        ' Scans bars nStartRec to nEndRec for ARM crossings and keeps every crossing that passes
        ' the penetration, anchor and trigger checks. Returns True with the output arrays trimmed
        ' to the signal count, or False when none is found. fARMValue is left at the last ARM
        ' value computed.
        Dim nSignalRec As Integer
        Dim fCushionValueBefore As Single
        Dim fAnchor As Single
        Dim fATRValue As Single
        Dim fCushionValueAfter As Single
        Dim nCurRec As Integer
        Dim bARMCrossed As Boolean
        Dim nRecordCount As Integer

        ' Output arrays start with 11 slots and grow as needed.
        ReDim anARMRec(10)
        ReDim anSignalRec(10)
        ReDim afTrigger(10)
        ReDim afCushionValue(10)

        ' The ARM offset is scaled by the ATR at the first bar of the range.
        fATRValue = oDP.ATREx(nStartRec, nATRPeriod)
        'look for an "ARM"
        For nCurRec = nStartRec To nEndRec
            ' For long, the ARM value is the level plus fARMLevel ATRs, or minus that in breakout
            ' mode. Example: level 100, fARMLevel 0.5 and ATR 4 give 102 for reversal and 98 for
            ' breakout. Breakout needs the high to rise through the ARM value from at or below it;
            ' otherwise the low must fall through it. Short mirrors both. The first bar of the
            ' range can never cross, since its previous bar lies outside the range.
            If bLong Then
                'if higher odds (breakout), then waiting inside, means looking for close above?
                'if lower odds (reversal system), then waiting for price to close through the ML to prevent selling against the trend
                fARMValue = fMoneyZoneLevel + fARMLevel * fATRValue * CType(IIf(bBreakOutSystem, -1, 1), Integer)
                If bBreakOutSystem Then
                    bARMCrossed = (nCurRec > nStartRec AndAlso oDP.High(nCurRec) - fARMValue > 0 AndAlso oDP.High(nCurRec - 1) <= fARMValue)
                Else
                    bARMCrossed = (nCurRec > nStartRec AndAlso oDP.Low(nCurRec) - fARMValue < 0 AndAlso oDP.Low(nCurRec - 1) >= fARMValue)
                End If
            Else
                fARMValue = fMoneyZoneLevel - fARMLevel * fATRValue * CType(IIf(bBreakOutSystem, -1, 1), Integer)
                If bBreakOutSystem Then
                    bARMCrossed = (nCurRec > nStartRec AndAlso oDP.Low(nCurRec) - fARMValue < 0 AndAlso oDP.Low(nCurRec - 1) >= fARMValue)
                Else
                    bARMCrossed = (nCurRec > nStartRec AndAlso oDP.High(nCurRec) - fARMValue > 0 AndAlso oDP.High(nCurRec - 1) <= fARMValue)
                End If
            End If
            ' On a crossing, the penetration, anchor and trigger checks run in that order, each
            ' only if the one before passed.
            If bARMCrossed Then
                'we have an ARM
                If IsValidPenetration(bLong, oDP, nStartRec, nCurRec, nAnchorLookback, fARMValue, bReversalSystem) Then
                    'get all the values we use for test
                    fATRValue = oDP.ATREx(nCurRec, nATRPeriod)
                    fCushionValueBefore = fMoneyZoneLevel - fCushionSize * fATRValue * CType(IIf(bLong = True, 1, -1), Integer)
                    fCushionValueAfter = fMoneyZoneLevel + fTriggerDistance * fATRValue * CType(IIf(bLong = True, 1, -1), Integer)
                    fAnchor = fMoneyZoneLevel + fAnchorSize * fATRValue * CType(IIf(bLong = True, 1, -1), Integer) * CType(IIf(bBreakOutSystem = True, -1, 1), Integer)

                    If IsValidAnchor(bLong, fAnchor, oDP, nAnchorLookback, nStartRec, nCurRec, bBreakOutSystem) Then
                        ' anchor has been established
                        ' price must now exceed the trigger point within the TimeToTriggerConfirm
                        If IsPriceAcrossTrigger(bLong, fCushionValueAfter, oDP, fCushionValueBefore, nTriggerTime, nCurRec, nEndRec, bBreakOutSystem, nSignalRec) Then
                            ' Entries at the same index describe one signal: its ARM bar, signal
                            ' bar, trigger price and cushion price.
                            anSignalRec(nRecordCount) = nSignalRec
                            anARMRec(nRecordCount) = nCurRec
                            afTrigger(nRecordCount) = fCushionValueAfter
                            afCushionValue(nRecordCount) = fCushionValueBefore
                            nRecordCount += 1
                            ' After the 11th signal the arrays grow to 23 slots, since the upper
                            ' bound is nRecordCount * 2; the next growth gives 47, and so on.
                            If nRecordCount = anARMRec.Length Then
                                ReDim Preserve anARMRec(nRecordCount * 2)
                                ReDim Preserve anSignalRec(nRecordCount * 2)
                                ReDim Preserve afTrigger(nRecordCount * 2)
                                ReDim Preserve afCushionValue(nRecordCount * 2)
                            End If

                            ' Moves the loop to the signal bar, so the next ARM search starts on
                            ' the bar after it and signals in one range do not overlap.
                            nCurRec = nSignalRec 'done with this MZ look for signal
                        End If
                    End If
                End If
            End If
        Next

        ' With no signals it returns False, leaving the 11-slot arrays as allocated.
        If nRecordCount = 0 Then Exit Function
        ' Trims each array to exactly nRecordCount entries, so callers can loop to Length - 1.
        If nRecordCount < anARMRec.Length Then
            ReDim Preserve anARMRec(nRecordCount - 1)
            ReDim Preserve anSignalRec(nRecordCount - 1)
            ReDim Preserve afTrigger(nRecordCount - 1)
            ReDim Preserve afCushionValue(nRecordCount - 1)
        End If
        TestMoneyZoneLevel = True
    End Function

    Private Function IsValidPenetration(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nCurRec As Integer, ByVal nLookBack As Integer, ByVal fARMValue As Single, ByVal bReversalSystem As Boolean) As Boolean
        ' Only for the reversal system: the ARM crossing is kept only if no bar in the window
        ' before it was already past the ARM value. For long that means no low below it; for
        ' short, no high above it. Other systems always pass.
        Dim nTestRec As Integer


        'for Reversal System relaxed local high/low filter
        If Not bReversalSystem Then Return True

        ' The window is the nLookBack bars before the ARM bar, never starting before the range
        ' start. Example: ARM bar 50, lookback 10 and range start 30 check bars 40 to 49; with
        ' range start 45 it checks bars 45 to 49.
        If nCurRec - nLookBack > nStartRec Then
            nStartRec = nCurRec - nLookBack
        End If
        'go backwards in time to see if any pivots when lowest before CurRec
        If bLong Then
            For nTestRec = nStartRec To nCurRec - 1
                If oDP.Low(nTestRec) - fARMValue < 0 Then
                    Return False
                End If
            Next
        Else
            For nTestRec = nStartRec To nCurRec - 1
                If oDP.High(nTestRec) - fARMValue > 0 Then
                    Return False
                End If

            Next
        End If

        Return True
    End Function


    Friend Function IsValidAnchor(ByVal bLong As Boolean, _
                                 ByVal fAnchor As Single, _
                                 ByVal oDP As CNSDPBase, _
                                 ByVal nAnchorLookback As Integer, _
                                 ByVal nStartRec As Integer, _
                                 ByVal nCurRec As Integer, _
                                 ByVal bBreakOutSystem As Boolean) As Boolean
        ' Checks that price reached the anchor within the same kind of window before the ARM bar.
        ' Breakout long needs the lowest low at or below the anchor, and breakout short the
        ' highest high at or above it. Otherwise long needs the highest high at or above the
        ' anchor, and short the lowest low at or below it.
        Dim nRec As Integer
        Dim fLowestBetweenARMAndAnchor As Single

        ' Example: nAnchorLookback 0 makes the window empty, so the tracker keeps its starting
        ' value and the test fails for any positive anchor.
        If nCurRec - nAnchorLookback > nStartRec Then
            nStartRec = nCurRec - nAnchorLookback
        End If
        If bBreakOutSystem Then
            'go backwards in time to see if dropped below anchor before price made local low just before ARM

            If bLong Then
                ' Only the lowest-low tracker is seeded with Single.MaxValue. The highest-high
                ' tracker starts at 0, so for prices above zero the first bar replaces it.
                fLowestBetweenARMAndAnchor = Single.MaxValue
            End If

            For nRec = nStartRec To nCurRec - 1
                If bLong Then
                    If fLowestBetweenARMAndAnchor > oDP.Low(nRec) Then
                        fLowestBetweenARMAndAnchor = oDP.Low(nRec)
                    End If
                Else
                    If fLowestBetweenARMAndAnchor < oDP.High(nRec) Then
                        fLowestBetweenARMAndAnchor = oDP.High(nRec)
                    End If
                End If
            Next

            If Not bLong Then
                Return fLowestBetweenARMAndAnchor >= fAnchor
            Else
                Return fLowestBetweenARMAndAnchor <= fAnchor
            End If

        Else
            'breakout filter not applicable
            If Not bLong Then
                ' Mirror of the seeding above: here short tracks the lowest low and long the
                ' highest high.
                fLowestBetweenARMAndAnchor = Single.MaxValue
            End If

            For nRec = nStartRec To nCurRec - 1
                If Not bLong Then
                    If fLowestBetweenARMAndAnchor > oDP.Low(nRec) Then
                        fLowestBetweenARMAndAnchor = oDP.Low(nRec)
                    End If
                Else
                    If fLowestBetweenARMAndAnchor < oDP.High(nRec) Then
                        fLowestBetweenARMAndAnchor = oDP.High(nRec)
                    End If
                End If
            Next
            'breakout system would require new high/low within between arm and anchor

            If bLong Then
                Return fLowestBetweenARMAndAnchor >= fAnchor
            Else
                Return fLowestBetweenARMAndAnchor <= fAnchor
            End If
        End If
    End Function

    Friend Function IsPriceAcrossTrigger(ByVal bLong As Boolean, _
                                        ByVal fTrigger As Single, _
                                        ByVal oDP As CNSDPBase, _
                                        ByVal fcushionValue As Single, _
                                        ByVal nTriggerTime As Integer, _
                                        ByVal nCurRec As Integer, _
                                        ByVal nEndRec As Integer, _
                                         ByVal bBreakOutSystem As Boolean, _
                                        ByRef nSignalRec As Integer) As Boolean
        ' The signal must come within nTriggerTime bars after the ARM bar, inclusive, and not past
        ' the range end. Example: ARM bar 50, nTriggerTime 5 and range end 100 check bars 50 to
        ' 55.
        If nCurRec + nTriggerTime < nEndRec Then
            nEndRec = nCurRec + nTriggerTime
        End If

        ' Bars are checked in order and the cushion test comes first, so a bar that both breaks
        ' the cushion and closes beyond the trigger fails. For long, success is the first close
        ' above the trigger; for short, the first close below it. Running out of bars returns
        ' False, and nSignalRec is set only on success.
        For nCurRec = nCurRec To nEndRec
            If bLong Then
                If oDP.Low(nCurRec) - fcushionValue < 0 Then
                    'price dipped below the fCushionValueBefore, so fail
                    Exit Function
                ElseIf oDP.Close(nCurRec) > fTrigger Then
                    nSignalRec = nCurRec
                    Return True
                End If
            Else
                If oDP.High(nCurRec) - fcushionValue > 0 Then
                    'price rose above the fCushionValueBefore, so fail
                    Exit Function
                ElseIf oDP.Close(nCurRec) < fTrigger Then
                    nSignalRec = nCurRec
                    Return True
                End If
            End If
        Next
    End Function

    'if the order is placed when bar 1 closes then the begin
    'range is bar 2 open, which is nRec + 1
    'its possible the stop would not apply if a boundary is not
    'crossed before the trade is executed, which would mean the position
    'was closed so there could be a continuing problem with this position
    'so we need to know the boundary that was crossed
    Private Function GetStopRecordRange(ByVal adDate() As Date, ByVal nPeriodicity As enuPeriodicity, ByVal oDp As CNSDPBase, ByVal nOrderEntryRec As Integer, ByVal nBoundary As enuMoneyZoneBoundaries, ByRef nStopStartRec As Integer, ByRef nStopEndRec As Integer) As Boolean
        ' Scans forward from the order entry bar to the first boundary and sets the stop range to
        ' end on the bar before that boundary, with a start found by stepping back from the
        ' boundary date. Returns True whether or not a boundary is found; with none, the ByRef
        ' outputs keep the caller's values. Only a boundary type not listed below returns False.
        Dim nRec As Integer
        Dim dtBegin As Date
        Dim i1 As Integer
        'evaluation period is the prior entire day
        For nRec = nOrderEntryRec To oDp.NumRec - 1
            If BoundaryCrossed(adDate, nRec, nPeriodicity, nBoundary, nOrderEntryRec) Then
                Select Case nBoundary
                    Case enuMoneyZoneBoundaries.enuDefault
                        If nPeriodicity < enuPeriodicity.enuPeriodDaily Then
                            ' Intraday default: steps back a day at a time from the boundary bar's
                            ' time until the date falls before the order entry date, landing on
                            ' the day before it. Example: an order entry on a Wednesday and a
                            ' boundary on Thursday at 09:30 give Tuesday 09:30.
                            dtBegin = adDate(nRec).AddDays(-1)
                            Do While dtBegin.Date >= adDate(nOrderEntryRec).Date
                                dtBegin = dtBegin.AddDays(-1)
                            Loop
                            nStopStartRec = oDp.FindRecordByDate(dtBegin)
                            nStopEndRec = nRec - 1
                        Else
                            ' Daily default: takes the date one month before the boundary, moves
                            ' days 2 to 9 back to day 1 of that month and leaves other days as
                            ' they are. The monthly trade period then adjusts the date before the
                            ' record lookup. Example: a boundary on the 5th gives the 1st of the
                            ' previous month; one on the 15th gives the 15th.
                            dtBegin = adDate(nRec).AddMonths(-1)
                            Do While dtBegin.Day < 10 AndAlso dtBegin.Day > 1
                                dtBegin = dtBegin.AddDays(-1)
                            Loop
                            dtBegin = oDp.TradePeriod(enuPeriodicity.enuPeriodMonthly, 1S).MakeTradeDate(dtBegin)
                            nStopStartRec = oDp.FindRecordByDate(dtBegin)
                            nStopEndRec = nRec - 1
                        End If
                    Case enuMoneyZoneBoundaries.enuMonthly
                        ' Same one-month rule as the daily default.
                        dtBegin = adDate(nRec).AddMonths(-1)
                        Do While dtBegin.Day < 10 AndAlso dtBegin.Day > 1
                            dtBegin = dtBegin.AddDays(-1)
                        Loop
                        dtBegin = oDp.TradePeriod(enuPeriodicity.enuPeriodMonthly, 1S).MakeTradeDate(dtBegin)
                        nStopStartRec = oDp.FindRecordByDate(dtBegin)
                        nStopEndRec = nRec - 1
                    Case enuMoneyZoneBoundaries.enuQuartly
                        ' Quarterly looks back six months, with the same day adjustment.
                        dtBegin = adDate(nRec).AddMonths(-6)
                        Do While dtBegin.Day < 10 AndAlso dtBegin.Day > 1
                            dtBegin = dtBegin.AddDays(-1)
                        Loop
                        dtBegin = oDp.TradePeriod(enuPeriodicity.enuPeriodMonthly, 1S).MakeTradeDate(dtBegin)
                        nStopStartRec = oDp.FindRecordByDate(dtBegin)
                        nStopEndRec = nRec - 1
                    Case enuMoneyZoneBoundaries.enuWeekly
                        'assume its Friday, we know its not Saturday
                        For i1 = 1 To 7
                            ' Weekly: the start is the nearest of the previous seven bars that is
                            ' a Monday, or a Tuesday that follows a Friday. If none matches,
                            ' nStopStartRec keeps its incoming value.
                            If (adDate(nRec - i1).DayOfWeek = DayOfWeek.Monday) OrElse _
                                (adDate(nRec - i1).DayOfWeek = DayOfWeek.Tuesday AndAlso _
                                 adDate(nRec - i1 - 1).DayOfWeek = DayOfWeek.Friday) Then
                                nStopStartRec = nRec - i1
                                Exit For
                            End If
                        Next
                        nStopEndRec = nRec - 1
                        'return the monday
                    Case Else
                        Debug.Assert(False)
                        Return False
                End Select
                ' A start of zero or below is moved to 1.
                If nStopStartRec <= 0 Then nStopStartRec = 1 'evaluate from begin of dataset
                Exit For
            End If
        Next
        Return True
    End Function

    Public Function RunMZIndicator(ByVal oDP As CNSDPBase, _
                                  ByVal oIndicators As CIndicatorLibBase, _
                                  ByVal oPlot As CSystemPlotExBase, _
                                  ByVal bPlot As Boolean, _
                                  ByVal nOrderEntryRec As Integer, _
                                  ByVal bForStop As Boolean, _
                                  ByRef afLongIndicator() As Single, _
                                  ByRef afShortIndicator() As Single, _
                                  ByRef bSeperateArrays As Boolean, _
                                  ByVal afParams() As Single, _
                                  ByVal alLineColor() As Integer, _
                                  ByVal anLineStyle() As enuLineStyle, _
                                  ByVal anLineWidth() As Short, _
                                  ByVal bMZ2 As Boolean) As Boolean
        ' Per-bar session extremes: at each boundary the library data for the range gives fMax and
        ' fMin. These are written to the long and short arrays at the boundary bar and copied
        ' forward to every bar until the next boundary. afParams holds the increment at 0, the
        ' unit at 1, and the lookback at 2 for daily and longer bars or at 3 for intraday. It
        ' holds the boundary at 4 when bMZ2 is set, and the segment limit in its last entry. With
        ' bForStop the walk is limited to the range GetStopRecordRange finds around
        ' nOrderEntryRec.
        Dim nEndAllRec As Integer
        Dim fIncrement As Single
        Dim nUnit As enuMoneyZoneUnit
        Dim nStartRec As Integer
        Dim nEndRec As Integer
        Dim nRangeStartRec As Integer
        Dim nTempEndRec As Integer
        Dim nPlotStartRec As Integer
        Dim nCurRec As Integer
        Dim nLookback As Integer
        Dim nBoundary As enuMoneyZoneBoundaries
        Dim nMaxVolumeLevel As Integer
        Dim nValueLowLevel As Integer
        Dim nValueHighLevel As Integer
        Dim fTotalScale() As Single
        Dim adMZLevels() As Single
        Dim fMax As Single
        Dim fMin As Single
        Dim fValueLine As Single
        Dim nLongNumLevels As Integer
        Dim afLongX(,) As Single
        Dim afLongY(,) As Single
        Dim anLongBox() As Integer
        Dim anLongPointCount() As Integer
        Dim anLongStyleIndex() As Short
        Dim alLongLineColor() As Integer
        Dim anLongLineStyle() As enuLineStyle
        Dim anLongLineWidth() As Short
        Dim nLongLineIndex As Integer
        Dim afShortX(,) As Single
        Dim afShortY(,) As Single
        Dim anShortBox() As Integer
        Dim anShortPointCount() As Integer
        Dim anShortStyleIndex() As Short
        Dim alShortLineColor() As Integer
        Dim anShortLineStyle() As enuLineStyle
        Dim anShortLineWidth() As Short
        Dim nShortLineIndex As Integer

        nEndAllRec = oDP.NumRec - 1
        fIncrement = CSng(afParams(0))
        nUnit = CType(CInt(afParams(1)), enuMoneyZoneUnit)
        nLongNumLevels = CInt(afParams(afParams.Length - 1))

        nStartRec = 1
        ' Output arrays are allocated and zero-filled before the time-based check, so a False
        ' return still leaves them sized to the bar count.
        ReDim fTotalScale(nEndAllRec)
        ReDim adMZLevels(nEndAllRec)
        ReDim afLongIndicator(nEndAllRec)
        ReDim afShortIndicator(nEndAllRec)

        If Not oDP.Period.TimeBased Then
            Exit Function
        End If

        If oDP.Periodicity < enuPeriodicity.enuPeriodDaily Then
            nLookback = CInt(afParams(3))
        Else
            nLookback = CInt(afParams(2))
        End If
        Dim adate() As Date = oDP.ArrDate
        nEndAllRec = oDP.NumRec - 1
        ' Without bMZ2 the default boundary is used and afParams(4) is never read.
        If bMZ2 = False Then
            nBoundary = enuMoneyZoneBoundaries.enuDefault
        Else
            nBoundary = CType(CInt(afParams(4)), enuMoneyZoneBoundaries)
        End If
        nEndRec = nEndAllRec
        If bForStop Then
            If GetStopRecordRange(adate, oDP.Periodicity, oDP, nOrderEntryRec, nBoundary, nStartRec, nEndRec) Then
                ' The end is pushed out to at least the entry bar.
                If nEndRec < nOrderEntryRec Then
                    nEndRec = nOrderEntryRec
                End If
                ' A start after the entry bar fails the assertion in debug builds and is clamped
                ' to the entry bar.
                If nStartRec > nOrderEntryRec Then
                    Debug.Assert(False)
                    nStartRec = nOrderEntryRec
                End If
            Else
                'no start recognized, signals need to be evaluated from the beginning
                nStartRec = 1
                nEndRec = nEndAllRec
            End If
        End If

        For nCurRec = nStartRec To nEndRec
            ' The quarterly start argument is positive, so BoundaryCrossed uses its forward test.
            ' Once a range end lies past nStartRec, the reference is the bar after that end;
            ' before that it is nStartRec.
            If BoundaryCrossed(adate, nCurRec, oDP.Periodicity, nBoundary, CType(IIf(nTempEndRec > nStartRec, nTempEndRec + 1, nStartRec), Integer)) Then
                'date transition
                oIndicators.indDetermineMoneyZoneRecordRange2(CType(oDP, COTDPBase), nLookback, enuMoneyZoneHistorical.enuCurrent, nCurRec + 1, nBoundary, nRangeStartRec, nTempEndRec)
                ' Skipping an invalid range also skips the writes below, so that boundary bar
                ' keeps 0 and the following bars copy it.
                If nRangeStartRec > nTempEndRec OrElse nRangeStartRec < 0 OrElse nTempEndRec < 0 Then
                    'end of day?
                Else
                    ' Each segment shows the previous session's values and is drawn before they
                    ' are recomputed. On the first valid boundary fMax, fMin and nPlotStartRec are
                    ' still 0, so the first segments lie at zero from bar 0.
                    If bPlot Then
                        AddPlotLine(nPlotStartRec, nCurRec - 1, fMax, afLongX, afLongY, anLongBox, anLongPointCount, anLongStyleIndex, alLongLineColor, anLongLineStyle, anLongLineWidth, nLongLineIndex, CInt(alLineColor(0)), CType(anLineStyle(0), enuLineStyle), CShort(anLineWidth(0)), nLongNumLevels)
                        AddPlotLine(nPlotStartRec, nCurRec - 1, fMin, afShortX, afShortY, anShortBox, anShortPointCount, anShortStyleIndex, alShortLineColor, anShortLineStyle, anShortLineWidth, nShortLineIndex, CInt(alLineColor(1)), CType(anLineStyle(1), enuLineStyle), CShort(anLineWidth(1)), nLongNumLevels)
                        ' The next segment starts one bar before the boundary, so consecutive
                        ' segments join.
                        nPlotStartRec = nCurRec - 1
                    End If

                    If oIndicators.indMoneyZoneScale(oDP, nRangeStartRec, nTempEndRec, fIncrement, nUnit, fTotalScale) = True Then
                        If oIndicators.indMoneyZoneData(oDP, nRangeStartRec, nTempEndRec, fTotalScale, _
                                        adMZLevels, fMin, fValueLine, fMax, nMaxVolumeLevel, nValueLowLevel, nValueHighLevel) = True Then
                            ' If either library call fails, the boundary bar keeps 0.
                            afLongIndicator(nCurRec) = fMax
                            afShortIndicator(nCurRec) = fMin
                        End If
                    End If
                End If
            Else
                ' Between boundaries the last value is carried forward from the previous bar.
                afLongIndicator(nCurRec) = afLongIndicator(nCurRec - 1)
                afShortIndicator(nCurRec) = afShortIndicator(nCurRec - 1)
            End If
        Next
        bSeperateArrays = False
        If bPlot Then
            ' Closes the last open segment at the final bar before both sets are drawn.
            AddPlotLine(nPlotStartRec, nEndAllRec, fMax, afLongX, afLongY, anLongBox, anLongPointCount, anLongStyleIndex, alLongLineColor, anLongLineStyle, anLongLineWidth, nLongLineIndex, CInt(alLineColor(0)), CType(anLineStyle(0), enuLineStyle), CShort(anLineWidth(0)), nLongNumLevels)
            AddPlotLine(nPlotStartRec, nEndAllRec, fMin, afShortX, afShortY, anShortBox, anShortPointCount, anShortStyleIndex, alShortLineColor, anShortLineStyle, anShortLineWidth, nShortLineIndex, CInt(alLineColor(1)), CType(anLineStyle(1), enuLineStyle), CShort(anLineWidth(1)), nLongNumLevels)
            oPlot.PlotPriceMultiPolyLine(afLongX, afLongY, anLongBox, anLongPointCount, anLongStyleIndex, nLongLineIndex, alLongLineColor, anLongLineStyle, anLongLineWidth)
            oPlot.PlotPriceMultiPolyLine(afShortX, afShortY, anShortBox, anShortPointCount, anShortStyleIndex, nShortLineIndex, alShortLineColor, anShortLineStyle, anShortLineWidth)
        End If
        Return True
    End Function

    Public Function RunVolumeAtPriceIndicator(ByVal oDP As CNSDPBase, _
                                          ByVal oIndicators As CIndicatorLibBase, _
                                          ByVal oPlot As CSystemPlotExBase, _
                                          ByVal bPlot As Boolean, _
                                          ByRef afLongIndicator() As Single, _
                                          ByRef afShortIndicator() As Single, _
                                          ByRef bSeperateArrays As Boolean, _
                                          ByVal afParam() As Single, _
                                          ByVal alLineColor() As Integer, _
                                          ByVal anLineStyle() As enuLineStyle, _
                                          ByVal anLineWidth() As Short, _
                                          ByVal bMZ2 As Boolean) As Boolean
        ' Same boundary walk as RunMZIndicator, over all bars. The value stored in both arrays and
        ' plotted comes from the position in indMoneyZoneVolumeData's arguments that
        ' PlotVolumeProfile reads as fMaxVolume; here it lands in fMin. Segments are capped at
        ' 1000 rather than a parameter.
        Dim fIncrement As Single
        Dim nUnit As enuMoneyZoneUnit
        Dim nEndAllRec As Integer
        Dim fTotalScale() As Single
        Dim nEndRec As Integer
        Dim nPlotStartRec As Integer
        Dim nLookBack As Integer
        Dim afX(,) As Single
        Dim afY(,) As Single
        Dim anBox() As Integer
        Dim anPointCount() As Integer
        Dim anStyleIndex() As Short
        Dim anPlotLineColor() As Integer
        Dim anPlotLineStyle() As enuLineStyle
        Dim anPlotLineWidth() As Short
        Dim nLineIndex As Integer
        Dim nBoundary As enuMoneyZoneBoundaries
        Dim nStartBar As Integer
        Dim adDate() As Date
        Dim nMaxVolumeLevel As Integer
        Dim afVolume() As Single
        Dim fTotalVolume As Single
        Dim adMZLevels() As Single
        Dim fMin As Single

        nEndAllRec = oDP.NumRec - 1
        fIncrement = CSng(afParam(0))
        nUnit = CType(CInt(afParam(1)), enuMoneyZoneUnit)
        If Not oDP.Period.TimeBased Then 'only valid for time
            Exit Function
        End If
        ReDim fTotalScale(nEndAllRec)
        ReDim adMZLevels(nEndAllRec)
        ReDim afLongIndicator(nEndAllRec)
        ReDim afShortIndicator(nEndAllRec)
        'this is key to reading my historical value correctly
        If oDP.Periodicity < enuPeriodicity.enuPeriodDaily Then
            nLookBack = CInt(afParam(3))
        Else
            nLookBack = CInt(afParam(2))
        End If
        If bMZ2 = False Then
            nBoundary = enuMoneyZoneBoundaries.enuDefault
        Else
            nBoundary = CType(CInt(afParam(4)), enuMoneyZoneBoundaries)
        End If
        adDate = oDP.ArrDate

        For nCurRec As Integer = 1 To nEndAllRec
            ' nPlotStartRec changes only when bPlot is set, so without plotting the quarterly
            ' forward test keeps bar 1 as its reference.
            If BoundaryCrossed(adDate, nCurRec, oDP.Periodicity, nBoundary, CType(IIf(nPlotStartRec > 1, nPlotStartRec + 1, 1), Integer)) Then
                oIndicators.indDetermineMoneyZoneRecordRange2(CType(oDP, COTDPBase), nLookBack, enuMoneyZoneHistorical.enuCurrent, nCurRec + 1, nBoundary, nStartBar, nEndRec)
                If nStartBar > nEndRec OrElse nStartBar < 0 OrElse nEndRec < 0 Then
                    'no data range, either data is bogas, or bar beyond end of study
                Else
                    If bPlot Then
                        ' Draws the previous session's value before recomputing it; the first
                        ' segment lies at 0 from bar 0.
                        AddPlotLine(nPlotStartRec, nCurRec - 1, fMin, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColor(0)), CType(anLineStyle(0), enuLineStyle), CShort(anLineWidth(0)), 1000)
                        nPlotStartRec = nCurRec - 1
                    End If
                    If oIndicators.indMoneyZoneScale(oDP, nStartBar, nEndRec, fIncrement, nUnit, fTotalScale) = True Then
                        If oIndicators.indMoneyZoneVolumeData(oDP, nStartBar, nEndRec, fTotalScale, _
                                            afVolume, fMin, nMaxVolumeLevel, fTotalVolume) = True Then
                            ' Both arrays receive the same value, and only when both library calls
                            ' succeed.
                            afLongIndicator(nCurRec) = fMin
                            afShortIndicator(nCurRec) = fMin
                        End If
                    End If
                End If
            Else
                afLongIndicator(nCurRec) = afLongIndicator(nCurRec - 1)
                afShortIndicator(nCurRec) = afShortIndicator(nCurRec - 1)
            End If
        Next
        bSeperateArrays = False
        If bPlot Then
            AddPlotLine(nPlotStartRec, nEndAllRec, fMin, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColor(0)), CType(anLineStyle(0), enuLineStyle), CShort(anLineWidth(0)), 1000)
            oPlot.PlotPriceMultiPolyLine(afX, afY, anBox, anPointCount, anStyleIndex, nLineIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth)
        End If
        Return True
    End Function

    Public Function RunValueLineIndicator(ByVal oDP As CNSDPBase, _
                                         ByVal oIndicators As CIndicatorLibBase, _
                                         ByVal oPlot As CSystemPlotExBase, _
                                         ByVal bPlot As Boolean, _
                                         ByRef afLongIndicator() As Single, _
                                         ByRef afShortIndicator() As Single, _
                                         ByRef bSeperateArrays As Boolean, _
                                         ByVal afParam() As Single, _
                                         ByVal alLineColorParam() As Integer, _
                                         ByVal anLineStyleParam() As enuLineStyle, _
                                         ByVal anLineWidthParam() As Short, _
                                         ByVal bMZ2 As Boolean) As Boolean
        ' Same walk as RunVolumeAtPriceIndicator, storing and plotting fValueLine from
        ' indMoneyZoneData in both arrays. The segment limit comes from the last entry of afParam.
        Dim fIncrement As Single
        Dim nUnit As enuMoneyZoneUnit
        Dim nEndAllRec As Integer
        Dim nNumLevels As Integer
        Dim fTotalScale() As Single
        Dim nEndRec As Integer
        Dim nPlotStartRec As Integer
        Dim nLookBack As Integer
        Dim afX(,) As Single
        Dim afY(,) As Single
        Dim anBox() As Integer
        Dim anPointCount() As Integer
        Dim anStyleIndex() As Short
        Dim anPlotLineColor() As Integer
        Dim anPlotLineStyle() As enuLineStyle
        Dim anPlotLineWidth() As Short
        Dim nLineIndex As Integer
        Dim nBoundary As enuMoneyZoneBoundaries
        Dim nStartBar As Integer
        Dim adDate() As Date
        Dim nMaxVolumeLevel As Integer
        Dim nValueLowLevel As Integer
        Dim nValueHighLevel As Integer
        Dim adMZLevels() As Single
        Dim fMax As Single
        Dim fMin As Single
        Dim fValueLine As Single

        nEndAllRec = oDP.NumRec - 1
        fIncrement = CSng(afParam(0))
        nUnit = CType(CInt(afParam(1)), enuMoneyZoneUnit)
        nNumLevels = CInt(afParam(afParam.Length - 1))
        ReDim fTotalScale(nEndAllRec)
        ReDim adMZLevels(nEndAllRec)
        ReDim afLongIndicator(nEndAllRec)
        ReDim afShortIndicator(nEndAllRec)
        'this is key to reading my historical value correctly
        If oDP.Periodicity < enuPeriodicity.enuPeriodDaily Then
            nLookBack = CInt(afParam(3))
        Else
            nLookBack = CInt(afParam(2))
        End If
        If bMZ2 = False Then
            nBoundary = enuMoneyZoneBoundaries.enuDefault
        Else
            nBoundary = CType(CInt(afParam(4)), enuMoneyZoneBoundaries)
        End If
        adDate = oDP.ArrDate

        For nCurRec As Integer = 1 To nEndAllRec
            If BoundaryCrossed(adDate, nCurRec, oDP.Periodicity, nBoundary, CType(IIf(nPlotStartRec > 1, nPlotStartRec + 1, 1), Integer)) Then
                oIndicators.indDetermineMoneyZoneRecordRange2(CType(oDP, COTDPBase), nLookBack, enuMoneyZoneHistorical.enuCurrent, nCurRec + 1, nBoundary, nStartBar, nEndRec)
                If nStartBar > nEndRec OrElse nStartBar < 0 OrElse nEndRec < 0 Then
                    'no data range, either data is bogas, or bar beyond end of study
                Else
                    If bPlot Then
                        AddPlotLine(nPlotStartRec, nCurRec - 1, fValueLine, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColorParam(0)), CType(anLineStyleParam(0), enuLineStyle), CShort(anLineWidthParam(0)), nNumLevels)
                        nPlotStartRec = nCurRec - 1
                    End If

                    If oIndicators.indMoneyZoneScale(oDP, nStartBar, nEndRec, fIncrement, nUnit, fTotalScale) = True Then
                        If oIndicators.indMoneyZoneData(oDP, nStartBar, nEndRec, fTotalScale, _
                                        adMZLevels, fMin, fValueLine, fMax, nMaxVolumeLevel, _
                                        nValueLowLevel, nValueHighLevel) = True Then
                            afLongIndicator(nCurRec) = fValueLine
                            afShortIndicator(nCurRec) = fValueLine
                        End If
                    End If
                End If
            Else
                afLongIndicator(nCurRec) = afLongIndicator(nCurRec - 1)
                afShortIndicator(nCurRec) = afShortIndicator(nCurRec - 1)
            End If
        Next
        bSeperateArrays = False

        If bPlot Then
            AddPlotLine(nPlotStartRec, nEndAllRec, fValueLine, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColorParam(0)), CType(anLineStyleParam(0), enuLineStyle), CShort(anLineWidthParam(0)), nNumLevels)
            oPlot.PlotPriceMultiPolyLine(afX, afY, anBox, anPointCount, anStyleIndex, nLineIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth)
        End If
        Return True
    End Function

    Friend Function RunVolumeAtPriceConfluence(ByVal oDP As CNSDPBase, _
                                          ByVal oIndicators As CIndicatorLibBase, _
                                          ByVal oPlot As CSystemPlotExBase, _
                                          ByVal bPlot As Boolean, _
                                          ByRef afLongIndicator() As Single, _
                                          ByRef afShortIndicator() As Single, _
                                          ByRef bSeperateArrays As Boolean, _
                                          ByVal afParam() As Single, _
                                          ByVal alLineColor() As Integer, _
                                          ByVal anLineStyle() As enuLineStyle, _
                                          ByVal anLineWidth() As Short, _
                                          ByVal bMZ2 As Boolean) As Boolean
        ' Tracks where session levels cluster. At each boundary the session's level, held in fMin,
        ' becomes a monitored level, and old monitored and confluence levels age. Nearby monitored
        ' levels merge into confluence levels, and the nearest confirmed confluence levels above
        ' and below the close become the upper and lower bounds in the long and short arrays.
        ' afParam adds the ATR length at 5, the monitored-level lifetime in boundaries at 6, the
        ' cushion in ATRs at 7, the minimum levels for a confluence at 8 and the confluence
        ' lifetime at 9.
        Dim fIncrement As Single
        Dim nUnit As enuMoneyZoneUnit
        Dim nEndAllRec As Integer
        Dim fTotalScale() As Single
        Dim nEndRec As Integer
        Dim nPlotStartRec As Integer
        Dim nLookBack As Integer
        Dim afX(,) As Single
        Dim afY(,) As Single
        Dim anBox() As Integer
        Dim anPointCount() As Integer
        Dim anStyleIndex() As Short
        Dim anPlotLineColor() As Integer
        Dim anPlotLineStyle() As enuLineStyle
        Dim anPlotLineWidth() As Short
        Dim nLineIndex As Integer
        Dim nBoundary As enuMoneyZoneBoundaries
        Dim nStartBar As Integer
        Dim adDate() As Date
        Dim nMaxVolumeLevel As Integer
        Dim afVolume() As Single
        Dim fTotalVolume As Single
        Dim adMZLevels() As Single
        Dim fMin As Single
        Dim ConfluenceLevelList As New List(Of ConfluenceLevel)
        Dim MonitoredLevelList As New List(Of MonitoredLevel)
        Dim UpperLevelList As New List(Of ConfluenceLevel)
        Dim ExpiredLevelList As New List(Of MonitoredLevel)
        Dim afAverageTrueRange() As Single
        Dim nATRLength As Integer
        Dim x As Integer
        Dim nPeriods As Integer
        Dim nMinLevels As Integer
        Dim nCushion As Single
        Dim nMonitorLookback As Integer
        Dim nupperlevel As Single
        Dim nLowerLevel As Single

        nEndAllRec = oDP.NumRec - 1
        fIncrement = CSng(afParam(0))
        nUnit = CType(CInt(afParam(1)), enuMoneyZoneUnit)
        nATRLength = CInt(afParam(5))
        nPeriods = CInt(afParam(6))
        nCushion = afParam(7)
        nMinLevels = CInt(afParam(8))
        nMonitorLookback = CInt(afParam(9))
        nupperlevel = 0
        nLowerLevel = 0

        ' ATR comes first because cushions and label offsets are scaled by it. A failure returns
        ' False before the output arrays are allocated.
        If Not oIndicators.indWildersVolatility(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, _
                                                oDP.ArrClose, nATRLength, afAverageTrueRange) Then
            Exit Function
        End If
        If Not oDP.Period.TimeBased Then 'only valid for time
            Exit Function
        End If
        ReDim fTotalScale(nEndAllRec)
        ReDim adMZLevels(nEndAllRec)
        ReDim afLongIndicator(nEndAllRec)
        ReDim afShortIndicator(nEndAllRec)
        'this is key to reading my historical value correctly
        If oDP.Periodicity < enuPeriodicity.enuPeriodDaily Then
            nLookBack = CInt(afParam(3))
        Else
            nLookBack = CInt(afParam(2))
        End If
        If bMZ2 = False Then
            nBoundary = enuMoneyZoneBoundaries.enuDefault
        Else
            nBoundary = CType(CInt(afParam(4)), enuMoneyZoneBoundaries)
        End If
        adDate = oDP.ArrDate

        For nCurRec As Integer = 1 To nEndAllRec

            ' Written before this bar's update, so each bar carries the bounds from the previous
            ' bar's close; both start at 0.
            afLongIndicator(nCurRec) = nupperlevel
            afShortIndicator(nCurRec) = nLowerLevel

            If BoundaryCrossed(adDate, nCurRec, oDP.Periodicity, nBoundary, CType(IIf(nPlotStartRec > 1, nPlotStartRec + 1, 1), Integer)) Then
                oIndicators.indDetermineMoneyZoneRecordRange2(CType(oDP, COTDPBase), nLookBack, enuMoneyZoneHistorical.enuCurrent, nCurRec + 1, nBoundary, nStartBar, nEndRec)
                If nStartBar > nEndRec OrElse nStartBar < 0 OrElse nEndRec < 0 Then
                    'no data range, either data is bogas, or bar beyond end of study
                Else
                    If bPlot Then
                        AddPlotLine(nPlotStartRec, nCurRec - 1, fMin, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColor(3)), CType(anLineStyle(3), enuLineStyle), CShort(anLineWidth(3)), 1000)

                        ' ExpiredLevelList holds the monitored levels merged during the previous
                        ' boundary's grouping. Each is drawn to its EndRec, or to the bar before
                        ' this boundary if it has none yet.
                        For Each level As MonitoredLevel In ExpiredLevelList
                            If level.EndRec > 0 Then
                                AddPlotLine(level.StartRec - 1, level.EndRec, level.Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColor(2)), CType(anLineStyle(2), enuLineStyle), CShort(anLineWidth(2)), 1000)
                            Else
                                AddPlotLine(level.StartRec - 1, nCurRec - 1, level.Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColor(2)), CType(anLineStyle(2), enuLineStyle), CShort(anLineWidth(2)), 1000)
                            End If
                        Next
                        nPlotStartRec = nCurRec - 1
                    End If

                    If oIndicators.indMoneyZoneScale(oDP, nStartBar, nEndRec, fIncrement, nUnit, fTotalScale) = True Then
                        If oIndicators.indMoneyZoneVolumeData(oDP, nStartBar, nEndRec, fTotalScale, _
                                        afVolume, fMin, nMaxVolumeLevel, fTotalVolume) = True Then
                        End If
                    End If
                End If

                ' Order matters: the new level is added and old ones aged, confluence levels then
                ' expire, grouping sees the new level, and the bounds are computed from the
                ' updated confluence list. The cushion is nCushion ATRs at this bar, so 0.5 with
                ' ATR 4 gives 2. fMin is added even when the range above was invalid, in which
                ' case it still holds the previous session's value.
                UpdateMonitoredLevels(fMin, nCurRec, nPeriods, nCushion * afAverageTrueRange(nCurRec), MonitoredLevelList)
                ' Expired confluence levels move into UpperLevelList, which is read only when
                ' plotting.
                UpdateExpiringConfluence(nCurRec, ConfluenceLevelList, UpperLevelList, nMonitorLookback)
                ParseLevelsforConfluence(nCurRec, nMinLevels, MonitoredLevelList, ConfluenceLevelList, ExpiredLevelList)
                UpdateUpperLowerLevels(nCurRec, oDP.Close(nCurRec), nupperlevel, nLowerLevel, ConfluenceLevelList)
            Else
                ' Between boundaries the bounds are recomputed only when the close leaves the band
                ' between them. With both at 0 at the start, any positive close does.
                If oDP.Close(nCurRec) > nupperlevel Or oDP.Close(nCurRec) < nLowerLevel Then
                    Call UpdateUpperLowerLevels(nCurRec, oDP.Close(nCurRec), nupperlevel, nLowerLevel, ConfluenceLevelList)
                End If
            End If
        Next

        bSeperateArrays = True

        If bPlot Then
            AddPlotLine(nPlotStartRec, nEndAllRec, fMin, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColor(3)), CType(anLineStyle(3), enuLineStyle), CShort(anLineWidth(3)), 1000)

            ' Expired confluence levels are drawn in two pieces: color 0 from the first level to
            ' confirmation, and color 1 from confirmation to expiry. The touch count is written a
            ' quarter ATR below the level.
            If UpperLevelList.Count > 0 Then
                For x = 0 To UpperLevelList.Count - 1
                    AddPlotLine(UpperLevelList(x).StartRec, UpperLevelList(x).ConfirmedRec, _
                                UpperLevelList(x).Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColor(0)), CType(anLineStyle(0), enuLineStyle), CShort(anLineWidth(0)), 1000)
                    AddPlotLine(UpperLevelList(x).ConfirmedRec, UpperLevelList(x).EndRec, _
                                        UpperLevelList(x).Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColor(1)), CType(anLineStyle(1), enuLineStyle), CShort(anLineWidth(1)), 1000)

                    oPlot.PlotPriceText(UpperLevelList(x).EndRec - 1, CSng(UpperLevelList(x).Level - (0.25 * afAverageTrueRange(UpperLevelList(x).EndRec))), CStr(UpperLevelList(x).TouchCount))
                Next
            End If

            ' Contributors from the final grouping are drawn here, since no later boundary draws
            ' them.
            For Each level As MonitoredLevel In ExpiredLevelList
                If level.EndRec > 0 Then
                    AddPlotLine(level.StartRec - 1, level.EndRec, level.Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColor(2)), CType(anLineStyle(2), enuLineStyle), CShort(anLineWidth(2)), 1000)
                Else
                    AddPlotLine(level.StartRec - 1, nEndAllRec, level.Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColor(2)), CType(anLineStyle(2), enuLineStyle), CShort(anLineWidth(2)), 1000)
                End If
            Next

            ' Active confluence levels run to the last bar. Their label sits at the second-to-last
            ' bar but is offset by the ATR at the level's EndRec.
            If ConfluenceLevelList.Count > 0 Then
                For x = 0 To ConfluenceLevelList.Count - 1
                    AddPlotLine(ConfluenceLevelList(x).StartRec, ConfluenceLevelList(x).ConfirmedRec, _
                                ConfluenceLevelList(x).Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColor(0)), CType(anLineStyle(0), enuLineStyle), CShort(anLineWidth(0)), 1000)
                    AddPlotLine(ConfluenceLevelList(x).ConfirmedRec, nEndAllRec, _
                                        ConfluenceLevelList(x).Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColor(1)), CType(anLineStyle(1), enuLineStyle), CShort(anLineWidth(1)), 1000)

                    oPlot.PlotPriceText(nEndAllRec - 1, CSng(ConfluenceLevelList(x).Level - (0.25 * afAverageTrueRange(ConfluenceLevelList(x).EndRec))), CStr(ConfluenceLevelList(x).TouchCount))
                Next
            End If

            Call oPlot.PlotPriceMultiPolyLine(afX, afY, anBox, anPointCount, anStyleIndex, nLineIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth)
        End If
        Return True
    End Function

    Friend Function RunValueLineConfluence(ByVal oDP As CNSDPBase, _
                                         ByVal oIndicators As CIndicatorLibBase, _
                                         ByVal oPlot As CSystemPlotExBase, _
                                         ByVal bPlot As Boolean, _
                                         ByRef afLongIndicator() As Single, _
                                         ByRef afShortIndicator() As Single, _
                                         ByRef bSeperateArrays As Boolean, _
                                         ByVal afParam() As Single, _
                                         ByVal alLineColorParam() As Integer, _
                                         ByVal anLineStyleParam() As enuLineStyle, _
                                         ByVal anLineWidthParam() As Short, _
                                         ByVal bMZ2 As Boolean) As Boolean
        ' Same algorithm as RunVolumeAtPriceConfluence, but the session level monitored and
        ' plotted is fValueLine from indMoneyZoneData, and this function has no time-based check.
        Dim fIncrement As Single
        Dim nUnit As enuMoneyZoneUnit
        Dim nEndAllRec As Integer
        Dim fTotalScale() As Single
        Dim nEndRec As Integer
        Dim nPlotStartRec As Integer
        Dim nLookBack As Integer
        Dim afX(,) As Single
        Dim afY(,) As Single
        Dim anBox() As Integer
        Dim anPointCount() As Integer
        Dim anStyleIndex() As Short
        Dim anPlotLineColor() As Integer
        Dim anPlotLineStyle() As enuLineStyle
        Dim anPlotLineWidth() As Short
        Dim nLineIndex As Integer
        Dim nBoundary As enuMoneyZoneBoundaries
        Dim nStartBar As Integer
        Dim adDate() As Date
        Dim nMaxVolumeLevel As Integer
        Dim nValueLowLevel As Integer
        Dim nValueHighLevel As Integer
        Dim adMZLevels() As Single
        Dim fMax As Single
        Dim fMin As Single
        Dim fValueLine As Single
        Dim ConfluenceLevelList As New List(Of ConfluenceLevel)
        Dim MonitoredLevelList As New List(Of MonitoredLevel)
        Dim UpperLevelList As New List(Of ConfluenceLevel)
        Dim ExpiredLevelList As New List(Of MonitoredLevel)
        Dim afAverageTrueRange() As Single
        Dim nATRLength As Integer
        Dim x As Integer
        Dim nPeriods As Integer
        Dim nMinLevels As Integer
        Dim nCushion As Single
        Dim nMonitorLookback As Integer
        Dim nupperlevel As Single
        Dim nLowerLevel As Single

        nEndAllRec = oDP.NumRec - 1
        fIncrement = CSng(afParam(0))
        nUnit = CType(CInt(afParam(1)), enuMoneyZoneUnit)
        nATRLength = CInt(afParam(5))
        nPeriods = CInt(afParam(6))
        nCushion = afParam(7)
        nMinLevels = CInt(afParam(8))
        nMonitorLookback = CInt(afParam(9))
        nupperlevel = 0
        nLowerLevel = 0

        If Not oIndicators.indWildersVolatility(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, _
                                                oDP.ArrClose, nATRLength, afAverageTrueRange) Then
            Exit Function
        End If

        ReDim fTotalScale(nEndAllRec)
        ReDim adMZLevels(nEndAllRec)
        ReDim afLongIndicator(nEndAllRec)
        ReDim afShortIndicator(nEndAllRec)
        'this is key to reading my historical value correctly
        If oDP.Periodicity < enuPeriodicity.enuPeriodDaily Then
            nLookBack = CInt(afParam(3))
        Else
            nLookBack = CInt(afParam(2))
        End If
        If bMZ2 = False Then
            nBoundary = enuMoneyZoneBoundaries.enuDefault
        Else
            nBoundary = CType(CInt(afParam(4)), enuMoneyZoneBoundaries)
        End If
        adDate = oDP.ArrDate

        For nCurRec As Integer = 1 To nEndAllRec

            afLongIndicator(nCurRec) = nupperlevel
            afShortIndicator(nCurRec) = nLowerLevel

            If BoundaryCrossed(adDate, nCurRec, oDP.Periodicity, nBoundary, CType(IIf(nPlotStartRec > 1, nPlotStartRec + 1, 1), Integer)) Then
                oIndicators.indDetermineMoneyZoneRecordRange2(CType(oDP, COTDPBase), nLookBack, enuMoneyZoneHistorical.enuCurrent, nCurRec + 1, nBoundary, nStartBar, nEndRec)
                If nStartBar > nEndRec OrElse nStartBar < 0 OrElse nEndRec < 0 Then
                    'no data range, either data is bogas, or bar beyond end of study
                Else
                    If bPlot Then
                        AddPlotLine(nPlotStartRec, nCurRec - 1, fValueLine, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColorParam(3)), CType(anLineStyleParam(3), enuLineStyle), CShort(anLineWidthParam(3)), 1000)

                        For Each level As MonitoredLevel In ExpiredLevelList
                            If level.EndRec > 0 Then
                                AddPlotLine(level.StartRec - 1, level.EndRec, level.Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColorParam(2)), CType(anLineStyleParam(2), enuLineStyle), CShort(anLineWidthParam(2)), 1000)
                            Else
                                AddPlotLine(level.StartRec - 1, nCurRec - 1, level.Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColorParam(2)), CType(anLineStyleParam(2), enuLineStyle), CShort(anLineWidthParam(2)), 1000)
                            End If
                        Next
                        nPlotStartRec = nCurRec - 1
                    End If

                    If oIndicators.indMoneyZoneScale(oDP, nStartBar, nEndRec, fIncrement, nUnit, fTotalScale) = True Then
                        If oIndicators.indMoneyZoneData(oDP, nStartBar, nEndRec, fTotalScale, _
                                        adMZLevels, fMin, fValueLine, fMax, nMaxVolumeLevel, _
                                        nValueLowLevel, nValueHighLevel) = True Then
                        End If
                    End If
                End If

                ' Same update order as in RunVolumeAtPriceConfluence, monitoring fValueLine
                ' instead.
                UpdateMonitoredLevels(fValueLine, nCurRec, nPeriods, nCushion * afAverageTrueRange(nCurRec), MonitoredLevelList)
                UpdateExpiringConfluence(nCurRec, ConfluenceLevelList, UpperLevelList, nMonitorLookback)
                ParseLevelsforConfluence(nCurRec, nMinLevels, MonitoredLevelList, ConfluenceLevelList, ExpiredLevelList)
                UpdateUpperLowerLevels(nCurRec, oDP.Close(nCurRec), nupperlevel, nLowerLevel, ConfluenceLevelList)
            Else
                If oDP.Close(nCurRec) > nupperlevel Or oDP.Close(nCurRec) < nLowerLevel Then
                    Call UpdateUpperLowerLevels(nCurRec, oDP.Close(nCurRec), nupperlevel, nLowerLevel, ConfluenceLevelList)
                End If
            End If
        Next
        bSeperateArrays = True

        If bPlot Then
            AddPlotLine(nPlotStartRec, nEndAllRec, fValueLine, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColorParam(3)), CType(anLineStyleParam(3), enuLineStyle), CShort(anLineWidthParam(3)), 1000)

            If UpperLevelList.Count > 0 Then
                For x = 0 To UpperLevelList.Count - 1
                    AddPlotLine(UpperLevelList(x).StartRec, UpperLevelList(x).ConfirmedRec, _
                                UpperLevelList(x).Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColorParam(0)), CType(anLineStyleParam(0), enuLineStyle), CShort(anLineWidthParam(0)), 1000)
                    AddPlotLine(UpperLevelList(x).ConfirmedRec, UpperLevelList(x).EndRec, _
                                        UpperLevelList(x).Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColorParam(1)), CType(anLineStyleParam(1), enuLineStyle), CShort(anLineWidthParam(1)), 1000)

                    oPlot.PlotPriceText(UpperLevelList(x).EndRec - 1, CSng(UpperLevelList(x).Level - (0.25 * afAverageTrueRange(UpperLevelList(x).EndRec))), CStr(UpperLevelList(x).TouchCount))
                Next
            End If

            For Each level As MonitoredLevel In ExpiredLevelList
                If level.EndRec > 0 Then
                    AddPlotLine(level.StartRec - 1, level.EndRec, level.Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColorParam(2)), CType(anLineStyleParam(2), enuLineStyle), CShort(anLineWidthParam(2)), 1000)
                Else
                    AddPlotLine(level.StartRec - 1, nEndAllRec, level.Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColorParam(2)), CType(anLineStyleParam(2), enuLineStyle), CShort(anLineWidthParam(2)), 1000)
                End If
            Next

            If ConfluenceLevelList.Count > 0 Then
                For x = 0 To ConfluenceLevelList.Count - 1
                    AddPlotLine(ConfluenceLevelList(x).StartRec, ConfluenceLevelList(x).ConfirmedRec, _
                                ConfluenceLevelList(x).Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColorParam(0)), CType(anLineStyleParam(0), enuLineStyle), CShort(anLineWidthParam(0)), 1000)
                    AddPlotLine(ConfluenceLevelList(x).ConfirmedRec, nEndAllRec, _
                                        ConfluenceLevelList(x).Level, afX, afY, anBox, anPointCount, anStyleIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth, nLineIndex, CInt(alLineColorParam(1)), CType(anLineStyleParam(1), enuLineStyle), CShort(anLineWidthParam(1)), 1000)

                    oPlot.PlotPriceText(nEndAllRec - 1, CSng(ConfluenceLevelList(x).Level - (0.25 * afAverageTrueRange(ConfluenceLevelList(x).EndRec))), CStr(ConfluenceLevelList(x).TouchCount))
                Next
            End If

            Call oPlot.PlotPriceMultiPolyLine(afX, afY, anBox, anPointCount, anStyleIndex, nLineIndex, anPlotLineColor, anPlotLineStyle, anPlotLineWidth)
        End If
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        Return True
    End Function

    Private Function UpdateMonitoredLevels(ByVal fLevel As Single, ByVal nRec As Integer, ByVal nLookback As Integer, ByVal fCushion As Single, ByRef oMonitoredLevels As List(Of MonitoredLevel)) As Boolean
        ' Called once per boundary: ages every monitored level, drops those that reached
        ' nLookback, and appends the new session's level. Example with nLookback 3: a level added
        ' at boundary A has counter 1 at B and 2 at C, and is removed at D. It therefore takes
        ' part in grouping at A, B and C, unless merged sooner.
        Dim nCurRec As Integer = 0

        For x As Integer = 0 To oMonitoredLevels.Count - 1
            oMonitoredLevels(x).ExpirationCounter += 1
            ' The first aging marks the level's end at the next boundary, so on the plot each
            ' level spans one session.
            If oMonitoredLevels(x).ExpirationCounter = 1 Then
                oMonitoredLevels(x).EndRec = nRec
            End If
        Next

        ' The index advances only when nothing is removed, since RemoveAt shifts the later entries
        ' down.
        Do While nCurRec < oMonitoredLevels.Count
            If oMonitoredLevels(nCurRec).ExpirationCounter >= nLookback Then
                oMonitoredLevels.RemoveAt(nCurRec)
            Else
                nCurRec += 1
            End If
        Loop

        Dim oObject As New MonitoredLevel

        oObject.Level = fLevel
        oObject.StartRec = nRec
        oObject.EndRec = 0
        oObject.ExpirationCounter = 0
        ' A zero cushion falls back to 1% of the level, for example 1.0 for a level of 100.
        oObject.Cushion = CSng(IIf(fCushion = 0, 0.01 * fLevel, fCushion))
        oMonitoredLevels.Add(oObject)

        Return True
    End Function

    Private Function UpdateExpiringConfluence(ByVal nRec As Integer, ByRef oConfluenceLevels As List(Of ConfluenceLevel), ByRef oExpiredLevels As List(Of ConfluenceLevel), ByVal nTimetoExpiration As Integer) As Boolean
        ' Ages every confluence level by one boundary and moves any whose counter passes
        ' nTimetoExpiration to oExpiredLevels, stamping EndRec with this bar. Grouping lowers a
        ' confluence's counter to that of any level merged into it, so touches keep it alive.
        ' Example: with limit 5 and counter 0 at creation, an untouched confluence expires at the
        ' sixth boundary after it.
        Dim x As Integer = 0

        Do While x < oConfluenceLevels.Count
            oConfluenceLevels(x).ExpirationCounter += 1
            If oConfluenceLevels(x).ExpirationCounter > nTimetoExpiration Then
                oConfluenceLevels(x).EndRec = nRec
                oExpiredLevels.Add(oConfluenceLevels(x))
                oConfluenceLevels.RemoveAt(x)
            Else
                x += 1
            End If
        Loop
        Return True
    End Function

    Private Function ParseLevelsforConfluence(ByVal nRec As Integer, ByVal nMinLevels As Integer, ByVal oMonitoredLevels As List(Of MonitoredLevel), ByRef oConfluenceLevels As List(Of ConfluenceLevel), ByRef oContributingLevels As List(Of MonitoredLevel)) As Boolean
        ' Merges monitored levels into confluence levels in two passes and records every merged
        ' monitored level in oContributingLevels, which is cleared first. oMonitoredLevels is
        ' passed ByVal, but as a reference type the removals below change the caller's list.
        Dim found As Boolean
        Dim fAverage As Single
        Dim fCushion As Single
        Dim oLevel As ConfluenceLevel
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer
        Dim TestList As New List(Of MonitoredLevel)

        oContributingLevels.Clear()

        x = 0
        ' Pass 1: a monitored level within an existing confluence's cushion joins the first such
        ' confluence in list order. The confluence's EndRec moves to the level's StartRec,
        ' TouchCount rises, and the level leaves the monitored list.
        Do While x < oMonitoredLevels.Count
            found = False
            For y = 0 To oConfluenceLevels.Count - 1
                If Math.Abs(oMonitoredLevels(x).Level - oConfluenceLevels(y).Level) < oConfluenceLevels(y).Cushion Then
                    oConfluenceLevels(y).EndRec = oMonitoredLevels(x).StartRec
                    ' Taking the smaller counter lets a newly added level, whose counter is 0,
                    ' restart the confluence's expiry count.
                    oConfluenceLevels(y).ExpirationCounter = Math.Min(oConfluenceLevels(y).ExpirationCounter, oMonitoredLevels(x).ExpirationCounter)
                    oConfluenceLevels(y).TouchCount += 1
                    oContributingLevels.Add(oMonitoredLevels(x))
                    oMonitoredLevels.RemoveAt(x)
                    found = True
                    Exit For
                End If
            Next
            If found = False Then
                x += 1
            End If
        Loop

        ' Pass 2: for each remaining level, gather the levels within its cushion, itself included,
        ' in list order. As soon as nMinLevels are gathered, their average becomes a new
        ' confluence confirmed at nRec; with nMinLevels 1 or less, any single level does.
        x = 0
        Do While x < oMonitoredLevels.Count
            TestList.Clear()

            found = False
            fAverage = 0
            fCushion = 0

            For y = 0 To oMonitoredLevels.Count - 1
                ' Matching uses the anchor level's own cushion, while fCushion keeps the widest
                ' cushion among the gathered levels for the sweep below.
                If Math.Abs(oMonitoredLevels(x).Level - oMonitoredLevels(y).Level) < oMonitoredLevels(x).Cushion Then
                    TestList.Add(oMonitoredLevels(y))
                    fAverage += oMonitoredLevels(y).Level
                    fCushion = Math.Max(fCushion, oMonitoredLevels(y).Cushion)
                    If TestList.Count >= nMinLevels Then
                        fAverage /= TestList.Count
                        oLevel = New ConfluenceLevel
                        oLevel.Level = fAverage
                        oLevel.StartRec = TestList(0).StartRec
                        ' The new confluence starts with the first gathered level's start bar and
                        ' counter; the sweep lowers the counter to that of the youngest absorbed
                        ' level.
                        oLevel.ExpirationCounter = TestList(0).ExpirationCounter
                        oLevel.Cushion = fCushion
                        oLevel.ConfirmedRec = nRec
                        oLevel.TouchCount = 0

                        ' Every monitored level within the widest cushion of the average is then
                        ' absorbed, including those already gathered, so TouchCount counts all of
                        ' them. Example: cushions of 1, nMinLevels 3 and levels 100.0, 100.4, 99.8
                        ' and 105 give an average of 100.07 for the first three. All three are
                        ' absorbed with TouchCount 3, and 105 stays monitored.
                        z = 0
                        Do While z < oMonitoredLevels.Count
                            If Math.Abs(fAverage - oMonitoredLevels(z).Level) < fCushion Then
                                oLevel.EndRec = oMonitoredLevels(z).StartRec
                                oLevel.Cushion = Math.Max(oLevel.Cushion, oMonitoredLevels(z).Cushion)
                                oLevel.ExpirationCounter = Math.Min(oLevel.ExpirationCounter, oMonitoredLevels(z).ExpirationCounter)
                                oLevel.TouchCount += 1
                                oContributingLevels.Add(oMonitoredLevels(z))
                                oMonitoredLevels.RemoveAt(z)
                            Else
                                z += 1
                            End If
                        Loop
                        oConfluenceLevels.Add(oLevel)
                        found = True

                        Exit For
                    End If
                End If
            Next
            ' After a new confluence, x stays where it is, because removals shift the list.
            If found = False Then
                x += 1
            End If
        Loop

        Return True
    End Function

    Private Function UpdateUpperLowerLevels(ByVal nRec As Integer, ByVal fClose As Single, ByRef fUpper As Single, ByRef fLower As Single, ByRef oConfluenceLevels As List(Of ConfluenceLevel)) As Boolean
        ' Upper becomes the lowest confirmed confluence level above the close, and lower the
        ' highest at or below it; with none, they are LargestSingle and 0. A level counts from its
        ' ConfirmedRec on. Example: close 102 with levels 95, 100, 108 and 110 gives upper 108 and
        ' lower 100. A level equal to the close counts as lower.
        fUpper = LargestSingle
        fLower = 0
        For x As Integer = 0 To oConfluenceLevels.Count - 1
            If nRec >= oConfluenceLevels(x).ConfirmedRec Then
                If oConfluenceLevels(x).Level > fClose Then
                    fUpper = Math.Min(fUpper, oConfluenceLevels(x).Level)
                Else
                    fLower = Math.Max(fLower, oConfluenceLevels(x).Level)
                End If
            End If
        Next
        Return True
    End Function
End Module
