' Turns incoming price ticks into bars kept in parallel per-record arrays (open, high, low, close,
' volume, dates, open interest and malTBO), all indexed 0 to mlNumRec - 1. ProcessTick is the
' entry point: it filters the tick by session and time, takes the writer lock, and then either
' extends or appends a time-based or tick-count bar, or hands the tick to the builder for volume,
' range, three line break, Heikin-Ashi, Renko/Kagi or point-and-figure bars. Those builders run
' while the lock is still held and read the last one to three records. They append bars through
' CreateNewBar and grow the current bar through UpdateExistingBar. They also share mdOpenCalcDate,
' the time of the first tick seen since the last completed bar, and use it as the next bar's open
' date. Every path reports its outcome through the ByRef nNumBarsAdded, which is set to -1 when a
' tick is dropped.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility

Partial Public Class CDP
    Inherits COTDPBase

#Region " Class Data "

#End Region

    ''' <summary>
    ''' Deletes record nRec by shifting each later record down one slot in every parallel array,
    ''' then shrinks the count. For example, with mlNumRec = 5 and nRec = 2, records 3 and 4 move to
    ''' 2 and 3 and the count becomes 4. When nRec is the last record the loop does not run and only
    ''' the count drops. The caller must keep nRec inside 0 to mlNumRec - 1.
    ''' </summary>
    Private Sub NukeDay(ByVal nRec As Integer)
        Dim nCnt As Integer

        For nCnt = nRec To mlNumRec - 2
            mafOpen(nCnt) = mafOpen(nCnt + 1)
            mafHigh(nCnt) = mafHigh(nCnt + 1)
            mafLow(nCnt) = mafLow(nCnt + 1)
            mafClose(nCnt) = mafClose(nCnt + 1)
            mafVolume(nCnt) = mafVolume(nCnt + 1)

            madDate(nCnt) = madDate(nCnt + 1)

            ' Close dates are shifted only for calculated or non-time-based periods, so
            ' madCloseDate is treated as meaningful only in those cases.
            If Not moPeriod Is Nothing Then
                If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                    madCloseDate(nCnt) = madCloseDate(nCnt + 1)
                End If
            End If
            mafOpenInt(nCnt) = mafOpenInt(nCnt + 1)
            malTBO(nCnt) = malTBO(nCnt + 1)
        Next nCnt

        mlNumRec -= 1
    End Sub

    ''' <summary>
    ''' Fixes a price in place. NaN and infinity become 0. A value above PRICE_MAX is divided once
    ''' by PRICE_MAX, so 2.5E9 becomes 250. A value still too large after that division, or any
    ''' value below PRICE_MIN, becomes 0.
    ''' </summary>
    Private Sub Normalize(ByRef fPrice As Single)
        Const PRICE_MAX As Single = 10000000.0# 'One hundred times the Biggest Index can ever get.
        Const PRICE_MIN As Single = -PRICE_MAX

        If Single.IsNaN(fPrice) OrElse Single.IsInfinity(fPrice) Then
            Debug.Assert(False)
            fPrice = 0
            Exit Sub
        End If

        If fPrice > PRICE_MAX Then
            fPrice /= PRICE_MAX
            If fPrice > PRICE_MAX Then
                Debug.Assert(False)
                fPrice = 0
            End If
        ElseIf fPrice < PRICE_MIN Then
            fPrice = 0
        End If
    End Sub


    ''' <summary>
    ''' IIf evaluates both arguments before choosing, and on a tie it returns fArg2.
    ''' </summary>
    Private Function fMax(ByVal fArg1 As Single, ByVal fArg2 As Single) As Single
        fMax = CSng(IIf(fArg1 > fArg2, fArg1, fArg2))
    End Function

    Private Function fMin(ByVal fArg1 As Single, ByVal fArg2 As Single) As Single
        fMin = CSng(IIf(fArg1 < fArg2, fArg1, fArg2))
    End Function

    ''' <summary>
    ''' Routes one tick into the bar arrays. nNumBarsAdded is -1 when the tick is outside the
    ''' session, out of date, or filtered by the base period. Otherwise it is whatever CreateNewBar
    ''' and the per-type builders leave in it. bHistorical lets ticks arrive earlier than the last
    ''' bar and forces Heikin-Ashi processing. bProcessDP is passed down so that new bars can
    ''' trigger ProcessDP.
    ''' </summary>
    Private Sub ProcessTick(ByVal dTickTime As Date, ByVal fLast As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByVal bHistorical As Boolean, ByRef nNumBarsAdded As Integer)
        Dim dCurDate As Date
        Dim nRecordIndex As Integer
        Dim bUpdatePeriod As Boolean
        Dim fBaseOpen As Single, fBaseHigh As Single, fBaseLow As Single
        Dim bNewBaseBar As Boolean, bNewBar As Boolean

        'If we aren't looking for ticks that occur outside the session, then don't
        If Not moTradePeriodPC.AllSessions AndAlso Not moTradePeriodPC.InSession(dTickTime) Then
            ' The session check runs before the lock is taken, so a rejected tick never blocks
            ' other readers or writers.
            nNumBarsAdded = -1
            Exit Sub
        End If

        ' The acquire sits outside the Try, so a timeout that throws here never reaches the
        ' Finally's release of a lock that was not held. Every Exit Sub below this point still
        ' passes through the Finally.
        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            'Flag the data object as dirty
            mbDirty = True

            'Make the trade date (only if Time Based) ... if not time based just use the TickDate
            If CPeriod.IsTimeBased(moPeriod.Periodicity) Then
                ' For time-based periods the tick time is mapped to its trade date, which lets all
                ' ticks of one bar period share a key. Other periods keep the raw tick time.
                dCurDate = moTradePeriodPC.MakeTradeDate(dTickTime)
            Else : dCurDate = dTickTime
            End If

            'Ignore out-of-date ticks
            If mlNumRec > 0 AndAlso Not bHistorical AndAlso dCurDate < madDate(mlNumRec - 1) Then
                ' A live tick older than the last bar's date is dropped. Historical loading skips
                ' this check.
                nNumBarsAdded = -1
                Exit Sub
            End If

            If Not moPeriod.Calculated AndAlso Not CPeriod.IsNonTimeBased(moPeriod.Periodicity) Then
                ' FindDate locates the bar that should hold dCurDate. The tick extends that bar
                ' only when an index was found and dCurDate does not pass that bar's date.
                ' Otherwise a new bar is created further down.
                nRecordIndex = FindDate(madDate, dCurDate)
                If nRecordIndex >= 0 AndAlso dCurDate <= madDate(nRecordIndex) Then
                    bUpdatePeriod = True
                End If

            Else
                'If this period is based off the neutral base period, then get the OHLC for that bar to use as the Open
                If moPeriod.Calculated AndAlso Not mbUpdateOnTicks AndAlso Not bHistorical AndAlso moPeriod.BasePeriodicity <> 0 Then
                    ' For calculated periods that are built from a base periodicity, the base
                    ' period decides whether a base bar has just completed and supplies its open,
                    ' high and low; fLast and fVolume may be replaced through ByRef. Heikin-Ashi
                    ' also needs bNewBar, which tells whether to start a new bar or revise the
                    ' last one.
                    If moPeriod.Periodicity = enuPeriodicity.enuPeriodHeikinAshi Then
                        If Not GetBarFromBasePC(dCurDate, fBaseOpen, fBaseHigh, fBaseLow, fLast, fVolume, bNewBar) Then
                            'No new bar added, and the tick filtered, exit
                            nNumBarsAdded = -1
                            Exit Sub
                        End If
                    Else
                        If Not NewBarInBasePC(dCurDate, fBaseOpen, fBaseHigh, fBaseLow, fLast, fVolume) Then
                            'No new bar added, and the tick filtered, exit
                            nNumBarsAdded = -1
                            Exit Sub
                        End If
                    End If

                    'We should update the calculated period, we've got one.
                    bNewBaseBar = True
                End If

                Select Case moPeriod.Periodicity
                    Case enuPeriodicity.enuPeriodTicks
                        ' Counts ticks modulo the compression, and a new bar starts only when the
                        ' counter is at 0. With compression 3 the ticks go new, update, update,
                        ' new, and so on.
                        bUpdatePeriod = mnNumTicks > 0
                        mnNumTicks = (mnNumTicks + 1) Mod moPeriod.Compression

                    Case enuPeriodicity.enuPeriodVolume
                        'Keep adding bars until there is no more volume in this tick
                        ProcessTickVolume(dCurDate, fLast, fVolume, bProcessDP, nNumBarsAdded)
                        Exit Sub

                    Case enuPeriodicity.enuPeriodRange
                        ' When a base bar has just completed and mbUseOHLCForNTB is set, the base
                        ' bar is replayed as synthetic ticks in a plausible intrabar order before
                        ' the real last price. An up bar is replayed as open, low, high; a down
                        ' bar as open, high, low. Each replayed tick is stamped nNumBarsAdded + 1
                        ' milliseconds after dCurDate, so the synthetic times keep moving forward
                        ' as bars are added.
                        If bNewBaseBar Then
                            If fLast > fBaseOpen Then                                                 'This is an up bar.
                                If mbUseOHLCForNTB Then
                                    ProcessTickRange(dCurDate, fBaseOpen, fVolume, bProcessDP, nNumBarsAdded)
                                    ProcessTickRange(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fBaseLow, fVolume, bProcessDP, nNumBarsAdded)
                                    ProcessTickRange(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fBaseHigh, fVolume, bProcessDP, nNumBarsAdded)
                                End If
                            Else                                                               'This is a down bar.
                                If mbUseOHLCForNTB Then
                                    ProcessTickRange(dCurDate, fBaseOpen, fVolume, bProcessDP, nNumBarsAdded)
                                    ProcessTickRange(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fBaseHigh, fVolume, bProcessDP, nNumBarsAdded)
                                    ProcessTickRange(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fBaseLow, fVolume, bProcessDP, nNumBarsAdded)
                                End If
                            End If

                            'Now actually process the last tick
                            ProcessTickRange(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fLast, fVolume, bProcessDP, nNumBarsAdded)
                        Else
                            ProcessTickRange(dCurDate, fLast, fVolume, bProcessDP, nNumBarsAdded)
                        End If
                        Exit Sub

                    Case enuPeriodicity.enuPeriodThreeLineBreak
                        ProcessTickThreeLineBreak(dCurDate, fLast, fVolume, bProcessDP, nNumBarsAdded)
                        Exit Sub

                    Case enuPeriodicity.enuPeriodHeikinAshi
                        ' Heikin-Ashi bars change only when the base period reports a bar, or on
                        ' historical data. A live tick with no base bar is otherwise ignored, but
                        ' nNumBarsAdded is left unchanged rather than set to -1.
                        If bNewBaseBar OrElse bHistorical Then
                            ProcessTickHeikinAshi(dCurDate, fBaseOpen, fBaseHigh, fBaseLow, fLast, fVolume, bNewBar, bProcessDP, nNumBarsAdded)
                        End If
                        Exit Sub

                    ' Renko and Kagi share the same replay-then-last sequence and the same
                    ' builder. ProcessTickRenko chooses points, percent or ATR brick sizing.
                    Case enuPeriodicity.enuPeriodRenko, enuPeriodicity.enuPeriodKagi
                        If bNewBaseBar Then
                            If fLast > fBaseOpen Then
                                'Process open-low-high-event
                                If mbUseOHLCForNTB Then
                                    ProcessTickRenko(dCurDate, fBaseOpen, fVolume, bProcessDP, nNumBarsAdded)
                                    ProcessTickRenko(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fBaseLow, fVolume, bProcessDP, nNumBarsAdded)
                                    ProcessTickRenko(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fBaseHigh, fVolume, bProcessDP, nNumBarsAdded)
                                End If
                            Else
                                'Process open-high-low-event
                                If mbUseOHLCForNTB Then
                                    ProcessTickRenko(dCurDate, fBaseOpen, fVolume, bProcessDP, nNumBarsAdded)
                                    ProcessTickRenko(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fBaseHigh, fVolume, bProcessDP, nNumBarsAdded)
                                    ProcessTickRenko(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fBaseLow, fVolume, bProcessDP, nNumBarsAdded)
                                End If
                            End If

                            'Now actually process the last tick
                            ProcessTickRenko(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fLast, fVolume, bProcessDP, nNumBarsAdded)
                        Else
                            ProcessTickRenko(dCurDate, fLast, fVolume, bProcessDP, nNumBarsAdded)
                        End If
                        Exit Sub

                    Case enuPeriodicity.enuPeriodPointAndFigure
                        If bNewBaseBar Then
                            If fLast > fBaseOpen Then
                                If mbUseOHLCForNTB Then
                                    ProcessTickPointAndFigure(dCurDate, fBaseOpen, fVolume, bProcessDP, nNumBarsAdded)
                                    ProcessTickPointAndFigure(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fBaseLow, fVolume, bProcessDP, nNumBarsAdded)
                                    ProcessTickPointAndFigure(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fBaseHigh, fVolume, bProcessDP, nNumBarsAdded)
                                End If
                            Else
                                If mbUseOHLCForNTB Then
                                    ProcessTickPointAndFigure(dCurDate, fBaseOpen, fVolume, bProcessDP, nNumBarsAdded)
                                    ProcessTickPointAndFigure(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fBaseHigh, fVolume, bProcessDP, nNumBarsAdded)
                                    ProcessTickPointAndFigure(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fBaseLow, fVolume, bProcessDP, nNumBarsAdded)
                                End If
                            End If

                            'Now actually process the last tick
                            ProcessTickPointAndFigure(dCurDate.AddMilliseconds(nNumBarsAdded + 1), fLast, fVolume, bProcessDP, nNumBarsAdded)
                        Else
                            ProcessTickPointAndFigure(dCurDate, fLast, fVolume, bProcessDP, nNumBarsAdded)
                        End If
                        Exit Sub
                End Select
            End If

            ' This point is reached only by time-based periods and by tick bars. The time-based
            ' path assigns bUpdatePeriod only when a matching bar is found, so otherwise it keeps
            ' its default of False and a new bar is created.
            If bUpdatePeriod Then
                UpdateExistingBar(dCurDate, fLast, fVolume)     'It is assumed bProcessDP is False
            Else
                CreateNewBar(fLast, fVolume, dCurDate, dCurDate, bProcessDP, nNumBarsAdded)
            End If
        Finally
            moDataLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Builds bars that each hold a fixed amount of volume. The size is mfCalcParam either directly
    ''' or multiplied by an ATR taken from the daily base period or the configured base period, with
    ''' a minimum of 1. The tick is silently dropped, leaving nNumBarsAdded unchanged, when no base
    ''' data, no base record or no usable ATR is available.
    ''' </summary>
    Private Sub ProcessTickVolume(ByVal dTime As Date, ByVal fPrice As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
        Dim fVolPerBar As Single, dcp As CNSDPBase
        Dim nOldCount As Integer

        'Get the point value we have to work with ... if we are being calculated 
        'off a base period, then just use the chart point in the validated base
        If mnCalcParamUnit = enuPriceUnit.enuPriceUnitATR Then
            If moPeriod.BasePeriodicity = 0 Then
                dcp = GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
            Else
                dcp = GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, moPeriod.BasePeriodicity, moPeriod.BaseCompression)
            End If

            If dcp IsNot Nothing Then
                Dim b As COTDPBase = dcp
                ' Base record 0 is rejected, and so is any index outside the base's records. A
                ' volatility value is read at that index.
                Dim nBasePC As Integer = dcp.FindRecordByDate(dTime)

                'Make sure a new valid bar is in the base period, then assume that the latest point value off of it is close enough to use for recreating the period bar.
                If nBasePC > 0 AndAlso nBasePC < dcp.NumRec Then
                    ' The second parameter is passed to GetDPCalculation unchanged, together with
                    ' the ATR period count.
                    Dim afParam() As Single = {mnCalcATRPeriods, 5}
                    Dim dcATR As CCalculationsBase = b.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeVolatility, enuTerm.enuTermMedium, afParam)
                    If Not dcATR.ArraySingleData(0) Is Nothing Then
                        Dim fATR As Single = dcATR.SingleData(0, nBasePC)

                        ' Single.MinValue is checked alongside non-positive values, so the code
                        ' treats it as a marker for no value.
                        If fATR > 0 AndAlso fATR <> Single.MinValue Then
                            fVolPerBar = mfCalcParam * fATR
                            If fVolPerBar <= 1 Then fVolPerBar = 1
                        Else
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        Else
            fVolPerBar = mfCalcParam
        End If

        ' The record count is remembered so that ProcessDP can start at the first bar this tick
        ' created.
        nOldCount = mlNumRec

        'If no records, or the bar isn't finished, then keep adding to it
        If mlNumRec > 0 AndAlso mafVolume(mlNumRec - 1) + fVolume < fVolPerBar Then
            UpdateExistingBar(dTime, fPrice, fVolume) 'It is assumed bProcessDP is False
        Else
            'Else start a new bar and add volume until all is consumed

            'Add the first and assume that this could perhaps fill the bar
            CreateNewBar(fPrice, fVolume, dTime, dTime, bProcessDP, nNumBarsAdded)
            dTime = dTime.AddMilliseconds(1)

            ' Splits oversized volume across several bars. With a bar size of 100 and a tick of
            ' 250 arriving after a bar that holds 80, the new bar gets 250, is trimmed to 100 with
            ' 150 carried over, that bar is trimmed to 100 with 50 carried over, and the loop
            ' stops. The 80 bar stays as it is. Each extra bar is one millisecond later, and the
            ' loop relies on CreateNewBar appending at index mlNumRec - 1.
            While mafVolume(mlNumRec - 1) > fVolPerBar
                'Create new bars
                fVolume = mafVolume(mlNumRec - 1) - fVolPerBar      'Save the extra volume
                mafVolume(mlNumRec - 1) = fVolPerBar                'Right size the previous volume
                ' Overflow bars pass False for bProcessDP, and the single ProcessDP call below
                ' covers all of them from nOldCount.
                CreateNewBar(fPrice, fVolume, dTime, dTime, False, nNumBarsAdded)
                dTime = dTime.AddMilliseconds(1)
            End While
        End If

        'Process the DP
        If bProcessDP AndAlso nOldCount < mlNumRec Then
            ProcessDP(True, True, nOldCount, False)
        End If
    End Sub

    ''' <summary>
    ''' Builds range bars, where a bar closes once its high-to-low span reaches fPointValue. The
    ''' span is measured in points, as a percent of a reference price from the last bar, or as a
    ''' multiple of the base-period ATR. In the ATR case the tick is dropped when no usable ATR
    ''' exists.
    ''' </summary>
    Private Sub ProcessTickRange(ByVal dTime As Date, ByVal fLast As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
        Dim dcp As CNSDPBase
        Dim nBasePC As Integer
        Dim fPointValue As Single
        Dim nOldCount As Integer

        'Get the point value we have to work with
        Select Case mnCalcParamUnit
            Case enuPriceUnit.enuPriceUnitPoints
                fPointValue = mfCalcParam
            Case enuPriceUnit.enuPriceUnitPercent
                ' The percent reference depends on direction. A tick at or above the last high
                ' uses the low, a tick at or below the last low uses the high, and otherwise the
                ' close is used. For example, low 100 and mfCalcParam 2 give a range of 2 on an
                ' upward break. With no records the range stays 0 and the first bar is simply
                ' created below.
                If mlNumRec > 0 Then
                    If fLast >= mafHigh(mlNumRec - 1) Then
                        fPointValue = mafLow(mlNumRec - 1) * mfCalcParam / 100.0#
                    ElseIf fLast <= mafLow(mlNumRec - 1) Then
                        fPointValue = mafHigh(mlNumRec - 1) * mfCalcParam / 100.0#
                    Else
                        fPointValue = mafClose(mlNumRec - 1) * mfCalcParam / 100.0#
                    End If
                End If
            Case enuPriceUnit.enuPriceUnitATR
                'If they are based on the ATR, then it is percent of ATR (not points), just like Range Bars
                'If we are being calculated off a base period, then just use the chart point in the validated base
                If moPeriod.BasePeriodicity = 0 Then
                    dcp = GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
                Else
                    dcp = GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, moPeriod.BasePeriodicity, moPeriod.BaseCompression)
                End If

                If dcp IsNot Nothing Then
                    'Make sure a new valid bar is in the base period, then assume that the latest point value off of it is close enough to use for recreating the period bar.
                    nBasePC = dcp.FindRecordByDate(dTime)

                    If nBasePC > 0 AndAlso nBasePC < dcp.NumRec Then
                        Dim fATR As Single = dcp.ATREx(nBasePC, mnCalcATRPeriods)
                        If fATR > 0 AndAlso fATR <> Single.MinValue Then
                            fPointValue = mfCalcParam * fATR
                        Else
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If
        End Select

        nOldCount = mlNumRec

        ' The first tick always opens the first bar.
        If mlNumRec = 0 Then
            CreateNewBar(fLast, fVolume, dTime, dTime, bProcessDP, nNumBarsAdded)

            'If we are less than or equal to the last bar by the size, then add a new bar at least
        ElseIf fLast <= mafLow(mlNumRec - 1) AndAlso mafHigh(mlNumRec - 1) - fLast >= fPointValue Then
            ' Closes the current bar at exactly high minus the range, then opens the next bar one
            ' hundredth below that close. The loop repeats while the price is still a full range
            ' below the new bar's high. For example, with a range of 2, high 100 and a tick at 97,
            ' the bar closes at 98 and a new bar starts at 97.99.
            Do
                UpdateExistingBar(dTime, mafHigh(mlNumRec - 1) - fPointValue, 0)
                CreateNewBar(mafClose(mlNumRec - 1) - 0.01, fVolume, dTime, dTime, bProcessDP, nNumBarsAdded)
                dTime = dTime.AddMilliseconds(1)
            Loop While fLast <= mafLow(mlNumRec - 1) AndAlso mafHigh(mlNumRec - 1) - fLast >= fPointValue

            'If we are more than or equal to the last bar by the size, then add a new bar at least
        ElseIf fLast >= mafHigh(mlNumRec - 1) AndAlso fLast - mafLow(mlNumRec - 1) >= fPointValue Then
            ' This mirrors the falling case. The bar closes at low plus the range, the next bar
            ' opens one hundredth above it, and each extra bar is one millisecond later.
            Do
                UpdateExistingBar(dTime, mafLow(mlNumRec - 1) + fPointValue, 0)
                CreateNewBar(mafClose(mlNumRec - 1) + 0.01, fVolume, dTime, dTime, bProcessDP, nNumBarsAdded)
                dTime = dTime.AddMilliseconds(1)
            Loop While fLast >= mafHigh(mlNumRec - 1) AndAlso fLast - mafLow(mlNumRec - 1) >= fPointValue

            'else, just update the current bar
        Else
            UpdateExistingBar(dTime, fLast, fVolume)     'It is assumed bProcessDP is False
        End If

        'Process the DP
        If bProcessDP AndAlso nOldCount < mlNumRec Then
            ProcessDP(True, True, nOldCount, False)
        End If
    End Sub

    ''' <summary>
    ''' Builds three line break lines. A new line appears only when the price closes beyond the
    ''' high, or below the low, of each of the last three lines, or of as many lines as exist when
    ''' there are fewer than three. The new line spans from the previous line's extreme to the
    ''' price. mdOpenCalcDate records the time of the first tick since the last line and becomes the
    ''' new line's open date.
    ''' </summary>
    Private Sub ProcessTickThreeLineBreak(ByVal dTime As Date, ByVal fPrice As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
        Dim dOpenDate As Date

        dOpenDate = dTime

        If mlNumRec >= 3 Then
            If fPrice > mafHigh(mlNumRec - 1) AndAlso fPrice > mafHigh(mlNumRec - 2) AndAlso fPrice > mafHigh(mlNumRec - 3) Then
                If mdOpenCalcDate <> Nothing Then dOpenDate = mdOpenCalcDate
                ' After CreateNewBar appends, index mlNumRec - 2 is the line that was last before
                ' this tick. The new line is then rewritten to run from that line's high up to
                ' fPrice, and it carries only this tick's volume.
                CreateNewBar(fPrice, fVolume, dOpenDate, dTime, bProcessDP, nNumBarsAdded)

                mafLow(mlNumRec - 1) = mafHigh(mlNumRec - 2)
                mafOpen(mlNumRec - 1) = mafHigh(mlNumRec - 2)

                mafHigh(mlNumRec - 1) = fPrice
                mafClose(mlNumRec - 1) = fPrice
                mafVolume(mlNumRec - 1) = fVolume

                mdOpenCalcDate = dTime
            ElseIf fPrice < mafLow(mlNumRec - 1) AndAlso fPrice < mafLow(mlNumRec - 2) AndAlso fPrice < mafLow(mlNumRec - 3) Then
                If mdOpenCalcDate <> Nothing Then dOpenDate = mdOpenCalcDate
                CreateNewBar(fPrice, fVolume, dOpenDate, dTime, bProcessDP, nNumBarsAdded)

                mafHigh(mlNumRec - 1) = mafLow(mlNumRec - 2)
                mafOpen(mlNumRec - 1) = mafLow(mlNumRec - 2)

                mafLow(mlNumRec - 1) = fPrice
                mafClose(mlNumRec - 1) = fPrice
                mafVolume(mlNumRec - 1) = fVolume

                mdOpenCalcDate = dTime
            Else
                ' A tick that breaks nothing only records when a pending line started. It does not
                ' touch any existing bar.
                If mdOpenCalcDate = Nothing Then
                    mdOpenCalcDate = dTime
                End If
            End If
        ElseIf mlNumRec >= 2 Then
            If fPrice > mafHigh(mlNumRec - 1) AndAlso fPrice > mafHigh(mlNumRec - 2) Then
                If mdOpenCalcDate <> Nothing Then dOpenDate = mdOpenCalcDate
                CreateNewBar(fPrice, fVolume, dOpenDate, dTime, bProcessDP, nNumBarsAdded)

                mafLow(mlNumRec - 1) = mafHigh(mlNumRec - 2)
                mafOpen(mlNumRec - 1) = mafHigh(mlNumRec - 2)

                mafHigh(mlNumRec - 1) = fPrice
                mafClose(mlNumRec - 1) = fPrice
                mafVolume(mlNumRec - 1) = fVolume

                mdOpenCalcDate = dTime
            ElseIf fPrice < mafLow(mlNumRec - 1) AndAlso fPrice < mafLow(mlNumRec - 2) Then
                If mdOpenCalcDate <> Nothing Then dOpenDate = mdOpenCalcDate
                CreateNewBar(fPrice, fVolume, dOpenDate, dTime, bProcessDP, nNumBarsAdded)

                mafHigh(mlNumRec - 1) = mafLow(mlNumRec - 2)
                mafOpen(mlNumRec - 1) = mafLow(mlNumRec - 2)

                mafLow(mlNumRec - 1) = fPrice
                mafClose(mlNumRec - 1) = fPrice
                mafVolume(mlNumRec - 1) = fVolume

                mdOpenCalcDate = dTime
            Else
                If mdOpenCalcDate = Nothing Then
                    mdOpenCalcDate = dTime
                End If
            End If
        ElseIf mlNumRec >= 1 Then
            If fPrice > mafHigh(mlNumRec - 1) Then
                If mdOpenCalcDate <> Nothing Then dOpenDate = mdOpenCalcDate
                CreateNewBar(fPrice, fVolume, dOpenDate, dTime, bProcessDP, nNumBarsAdded)

                ' CreateNewBar has already appended by this point, so mlNumRec is at least 2 and
                ' index mlNumRec - 2 is the single earlier line.
                mafLow(mlNumRec - 1) = mafHigh(mlNumRec - 2)
                mafOpen(mlNumRec - 1) = mafHigh(mlNumRec - 2)

                mafHigh(mlNumRec - 1) = fPrice
                mafClose(mlNumRec - 1) = fPrice
                mafVolume(mlNumRec - 1) = fVolume

                mdOpenCalcDate = dTime
            ElseIf fPrice < mafLow(mlNumRec - 1) Then
                If mdOpenCalcDate <> Nothing Then dOpenDate = mdOpenCalcDate
                CreateNewBar(fPrice, fVolume, dOpenDate, dTime, bProcessDP, nNumBarsAdded)

                mafHigh(mlNumRec - 1) = mafLow(mlNumRec - 2)
                mafOpen(mlNumRec - 1) = mafLow(mlNumRec - 2)

                mafLow(mlNumRec - 1) = fPrice
                mafClose(mlNumRec - 1) = fPrice
                mafVolume(mlNumRec - 1) = fVolume

                mdOpenCalcDate = dTime
            Else
                If mdOpenCalcDate = Nothing Then
                    mdOpenCalcDate = dTime
                End If
            End If
        Else
            If mdOpenCalcDate <> Nothing Then dOpenDate = mdOpenCalcDate
            ' The first tick becomes the first line, and the pending open date is cleared.
            CreateNewBar(fPrice, fVolume, dOpenDate, dTime, bProcessDP, nNumBarsAdded)

            mdOpenCalcDate = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds Heikin-Ashi bars from base OHLC data. The HA close is the average of open, high, low
    ''' and last. The HA open is the midpoint of the previous HA bar's open and close. The HA high
    ''' and low widen the base extremes to include the HA open and close. For example, a previous
    ''' bar with open 10 and close 12 gives an HA open of 11; base O10 H13 L9 with last 12 gives
    ''' close 11, high 13 and low 9.
    ''' </summary>
    Private Sub ProcessTickHeikinAshi(ByVal dTime As Date, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fLast As Single, ByVal fVolume As Single, ByVal bNewBar As Boolean, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
        Dim dOldDate As Date
        Dim fClose, fHA_Open, fHA_High, fHA_Low As Single

        fClose = (fOpen + fHigh + fLow + fLast) / 4

        If mlNumRec = 0 Then
            If mdOpenCalcDate <> Nothing Then dOldDate = mdOpenCalcDate
            ' The first bar uses only the HA close as its price, because there is no prior bar to
            ' derive an HA open from.
            CreateNewBar(fClose, fVolume, dTime, dTime, bProcessDP, nNumBarsAdded)

            mdOpenCalcDate = Nothing
        Else
            If mdOpenCalcDate <> Nothing Then dOldDate = mdOpenCalcDate

            If bNewBar Then
                fHA_Open = (mafOpen(mlNumRec - 1) + mafClose(mlNumRec - 1)) / 2
                fHA_High = Math.Max(fHigh, Math.Max(fHA_Open, fClose))
                fHA_Low = Math.Min(fLow, Math.Min(fHA_Open, fClose))

                CreateNewBar(fHA_Open, fHA_High, fHA_Low, fClose, fVolume, dTime, dTime, bProcessDP, nNumBarsAdded)
            Else
                ' When the last bar is revised, the HA open comes from the bar before it. With a
                ' single record there is no such bar, so nothing is updated.
                If mlNumRec > 1 Then
                    fHA_Open = (mafOpen(mlNumRec - 2) + mafClose(mlNumRec - 2)) / 2
                    fHA_High = Math.Max(fHigh, Math.Max(fHA_Open, fClose))
                    fHA_Low = Math.Min(fLow, Math.Min(fHA_Open, fClose))

                    UpdateExistingBar(dTime, fHA_Open, fHA_High, fHA_Low, fClose, fVolume)
                End If
            End If

            mdOpenCalcDate = dTime
        End If
    End Sub

    ''' <summary>
    ''' Chooses the Renko brick sizing from mnCalcParamUnit and throws ApplicationException for any
    ''' other unit. That exception is thrown while ProcessTick holds the writer lock, and its
    ''' Finally releases the lock.
    ''' </summary>
    Private Sub ProcessTickRenko(ByVal dTime As Date, ByVal fLast As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
        Select Case mnCalcParamUnit
            Case enuPriceUnit.enuPriceUnitPoints
                ProcessTickRenkoPoints(dTime, fLast, fVolume, bProcessDP, nNumBarsAdded)
            Case enuPriceUnit.enuPriceUnitPercent
                ProcessTickRenkoPercent(dTime, fLast, fVolume, bProcessDP, nNumBarsAdded)
            Case enuPriceUnit.enuPriceUnitATR
                ProcessTickRenkoATR(dTime, fLast, fVolume, bProcessDP, nNumBarsAdded)
            Case Else
                Throw New ApplicationException("Invalid period parameter: Unit=" & mnCalcParamUnit.ToString)
        End Select
    End Sub

    ''' <summary>
    ''' Builds Renko bricks of a fixed size of mfCalcParam points. A brick is added for each full
    ''' brick the price moves beyond the last brick's high or low. Smaller moves only record a
    ''' pending open date.
    ''' </summary>
    Private Sub ProcessTickRenkoPoints(ByVal dTime As Date, ByVal fLast As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
        Dim fPointValue As Single
        Dim fPrice As Single
        Dim dOldDate As Date
        Dim nOldCount As Integer

        'Get the point value we have to work with
        fPointValue = mfCalcParam
        dOldDate = dTime
        nOldCount = mlNumRec

        If mlNumRec = 0 Then
            ' The first brick is snapped to a multiple of the brick size. CInt rounds half to
            ' even, so with brick 0.5 a price of 101.3 gives CInt(202.6) = 203 and a brick price
            ' of 101.5. The brick size must be nonzero.
            fPrice = CInt(fLast / fPointValue) * fPointValue
            CreateNewBar(fPrice, fVolume, dTime, dTime, bProcessDP, nNumBarsAdded)

        ElseIf fLast >= mafHigh(mlNumRec - 1) + fPointValue Then
            fPrice = mafHigh(mlNumRec - 1)

            If mdOpenCalcDate <> Nothing Then dOldDate = mdOpenCalcDate

            ' Stacks whole bricks from the last high up to fLast. For example, with high 100,
            ' brick 1 and a tick at 102.4, bricks 100-101 and 101-102 are made and the loop stops
            ' because 103 > 102.4. The first brick opens at the pending date, and later bricks are
            ' one millisecond apart.
            Do While fPrice + fPointValue <= fLast
                CreateNewBar(fPrice, fPrice + fPointValue, fPrice, fPrice + fPointValue, fVolume, dOldDate, dTime, bProcessDP, nNumBarsAdded)
                dTime = dTime.AddMilliseconds(1)
                dOldDate = dTime
                fPrice += fPointValue
            Loop
            mdOpenCalcDate = Nothing
        ElseIf fLast <= mafLow(mlNumRec - 1) - fPointValue Then
            fPrice = mafLow(mlNumRec - 1)
            If mdOpenCalcDate <> Nothing Then dOldDate = mdOpenCalcDate

            ' Mirrors the rising case, stepping down from the last low. Each brick has open and
            ' high at fPrice and low and close one brick lower.
            Do While fPrice - fPointValue >= fLast
                CreateNewBar(fPrice, fPrice, fPrice - fPointValue, fPrice - fPointValue, fVolume, dOldDate, dTime, bProcessDP, nNumBarsAdded)
                dTime = dTime.AddMilliseconds(1)
                dOldDate = dTime
                fPrice -= fPointValue
            Loop
            mdOpenCalcDate = Nothing
        Else
            If mdOpenCalcDate = Nothing Then
                mdOpenCalcDate = dTime
            End If
        End If

        'Process the DP
        If bProcessDP AndAlso nOldCount < mlNumRec Then
            ProcessDP(True, True, nOldCount, False)
        End If
    End Sub

    ''' <summary>
    ''' Renko bricks sized as a percent of the last brick's price. Rising bricks use the last high
    ''' as the reference and falling bricks use the last low. The first tick becomes an unrounded
    ''' brick.
    ''' </summary>
    Private Sub ProcessTickRenkoPercent(ByVal dTime As Date, ByVal fLast As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
        Dim fPointValue As Single
        Dim fPrice As Single
        Dim dOldDate As Date
        Dim nOldCount As Integer

        dOldDate = dTime
        nOldCount = mlNumRec

        If mlNumRec = 0 Then
            CreateNewBar(fLast, fVolume, dTime, dTime, bProcessDP, nNumBarsAdded)
        Else
            ' For example, with high 100 and 2 percent the brick is 2, so a new brick needs a tick
            ' at 102 or above. The size stays fixed for all bricks added by this tick.
            fPointValue = mafHigh(mlNumRec - 1) * mfCalcParam / 100.0#

            If fLast >= mafHigh(mlNumRec - 1) + fPointValue Then
                fPrice = mafHigh(mlNumRec - 1)

                If mdOpenCalcDate <> Nothing Then dOldDate = mdOpenCalcDate

                Do While fPrice + fPointValue <= fLast
                    CreateNewBar(fPrice, fPrice + fPointValue, fPrice, fPrice + fPointValue, fVolume, dOldDate, dTime, bProcessDP, nNumBarsAdded)
                    dTime = dTime.AddMilliseconds(1)
                    dOldDate = dTime
                    fPrice += fPointValue
                Loop
                mdOpenCalcDate = Nothing
            Else
                ' The falling size is recomputed from the low. With low 95 and 2 percent the brick
                ' is 1.9, so a tick must reach 93.1 or lower.
                fPointValue = mafLow(mlNumRec - 1) * mfCalcParam / 100.0#
                If fLast <= mafLow(mlNumRec - 1) - fPointValue Then
                    fPrice = mafLow(mlNumRec - 1)
                    If mdOpenCalcDate <> Nothing Then dOldDate = mdOpenCalcDate

                    Do While fPrice - fPointValue >= fLast
                        CreateNewBar(fPrice, fPrice, fPrice - fPointValue, fPrice - fPointValue, fVolume, dOldDate, dTime, bProcessDP, nNumBarsAdded)
                        dTime = dTime.AddMilliseconds(1)
                        dOldDate = dTime
                        fPrice -= fPointValue
                    Loop
                    mdOpenCalcDate = Nothing
                Else
                    If mdOpenCalcDate = Nothing Then
                        mdOpenCalcDate = dTime
                    End If
                End If
            End If
        End If

        'Process the DP
        If bProcessDP AndAlso nOldCount < mlNumRec Then
            ProcessDP(True, True, nOldCount, False)
        End If
    End Sub

    ''' <summary>
    ''' Renko bricks sized as mfCalcParam times the ATR of the daily base period, or of the
    ''' configured base period, at this tick's time. The tick is dropped without touching any bar or
    ''' nNumBarsAdded when no base data, no base record past index 0 or no positive ATR is
    ''' available.
    ''' </summary>
    Private Sub ProcessTickRenkoATR(ByVal dTime As Date, ByVal fLast As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
        Dim fPointValue As Single
        Dim fPrice As Single
        Dim dOldDate As Date
        Dim nOldCount As Integer
        Dim dcp As CNSDPBase
        Dim nBasePC As Integer
        Dim fBaseATR As Single

        dOldDate = dTime

        'Get the point value we have to work with ... if we are being calculated 
        'off a base period, then just use the chart point in the validated base
        If moPeriod.BasePeriodicity = 0 Then
            dcp = GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
        Else
            dcp = GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, moPeriod.BasePeriodicity, moPeriod.BaseCompression)
        End If

        If dcp IsNot Nothing Then
            'Make sure a new valid bar is in the base period, then assume that the latest point value off of it is close enough to use for recreating the period bar.
            nBasePC = dcp.FindRecordByDate(dTime)

            If nBasePC > 0 AndAlso nBasePC < dcp.NumRec Then
                fBaseATR = dcp.ATREx(nBasePC, mnCalcATRPeriods)
            Else
                Exit Sub
            End If
        Else
            Exit Sub
        End If

        ' This check guarantees a positive brick size before any division or stepping below, so
        ' the rounding of the first brick and the brick loops always have a nonzero step.
        If fBaseATR <= 0 OrElse fBaseATR = Single.MinValue Then Exit Sub
        fPointValue = mfCalcParam * fBaseATR
        nOldCount = mlNumRec

        ' Apart from the ATR-based size, the brick logic is the same as the points version,
        ' including rounding the first brick to a multiple of the brick size.
        If mlNumRec <= 0 Then
            fPrice = CInt(fLast / fPointValue) * fPointValue
            CreateNewBar(fPrice, fVolume, dTime, dTime, bProcessDP, nNumBarsAdded)

        ElseIf fLast >= mafHigh(mlNumRec - 1) + fPointValue Then
            fPrice = mafHigh(mlNumRec - 1)

            If mdOpenCalcDate <> Nothing Then dOldDate = mdOpenCalcDate

            Do While fPrice + fPointValue <= fLast
                CreateNewBar(fPrice, fPrice + fPointValue, fPrice, fPrice + fPointValue, fVolume, dOldDate, dTime, bProcessDP, nNumBarsAdded)
                dTime = dTime.AddMilliseconds(1)
                dOldDate = dTime
                fPrice += fPointValue
            Loop
            mdOpenCalcDate = Nothing

        ElseIf fLast <= mafLow(mlNumRec - 1) - fPointValue Then
            fPrice = mafLow(mlNumRec - 1)
            If mdOpenCalcDate <> Nothing Then dOldDate = mdOpenCalcDate

            Do While fPrice - fPointValue >= fLast
                CreateNewBar(fPrice, fPrice, fPrice - fPointValue, fPrice - fPointValue, fVolume, dOldDate, dTime, bProcessDP, nNumBarsAdded)
                dTime = dTime.AddMilliseconds(1)
                dOldDate = dTime
                fPrice -= fPointValue
            Loop
            mdOpenCalcDate = Nothing

        Else
            If mdOpenCalcDate = Nothing Then
                mdOpenCalcDate = dTime
            End If
        End If

        'Process the DP
        If bProcessDP AndAlso nOldCount < mlNumRec Then
            ProcessDP(True, True, nOldCount, False)
        End If
    End Sub
End Class
