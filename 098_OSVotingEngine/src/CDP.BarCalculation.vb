' Builds non-time-based bar series (tick, volume, Heikin-Ashi, Renko, range, point-and-figure) by
' replaying base bars as ticks into a scratch CDP, then hands that instance's arrays back through
' the ByRef parameters. Calculate picks the builder by periodicity. For ATR-priced periods the
' generic builders first run a backward pass to choose how far back to start. They then seed the
' scratch series with this instance's last bar, replay forward and record mdLastCalcDate, which
' NewBarInBasePC later compares against. The pair-ratio members share mafRatios, which
' SetArrPairRatio replaces under the writer lock.
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Threading
Imports EldeLin
Imports EldeLin.modDPUtil
Imports EldeLin.modOTError
Imports OSUtility
Imports OSUtility.modPortability
Imports OSUtility.modStringUtil
Imports OSUtility.modUtility
Imports OSUtility.modUtilityMain

Partial Public Class CDP
    Inherits COTDPBase
    Implements IDisposable

    ' Constructor members

    ' Pair Traders

    Public Overrides ReadOnly Property PairWeight2(ByVal nRec As Integer) As Single
        Get
            ' For pair traders an mfPairWt2 of exactly 1 wins; otherwise the weight is the negated
            ' ratio at nRec, e.g. a ratio of 0.75 gives -0.75. A missing array or an index at or
            ' past its end gives 0. Series that are not pair traders return mfPairWt2 as is.
            Dim sNativeInfo As String = String.Empty
            Try
                If mbPairTrader Then
                    If mfPairWt2 = 1.0F Then
                        Return 1.0F
                    End If
                    If mafRatios Is Nothing OrElse mafRatios.Length <= nRec Then
                        Return 0.0F
                    End If
                    Return -mafRatios(nRec)
                End If
                Return mfPairWt2
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The caller's array reference is stored, not copied, so later writes to that array show
    ''' through PriceRatio and PairWeight2. mbDirty flags that the ratios changed.
    ''' </summary>
    Public Sub SetArrPairRatio(ByRef afRatio() As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            ' The lock is taken before the inner Try, so ReleaseWriterLock in the Finally runs
            ' only once the lock is actually held.
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                mafRatios = afRatio
                mbDirty = True
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public ReadOnly Property PriceRatio(ByVal nRec As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' This bound is the same as PairWeight2's Length <= nRec test. Unlike PairWeight2,
                ' the raw ratio is returned without negation.
                If mafRatios Is Nothing OrElse mafRatios.Length < nRec + 1 Then
                    Return 0.0F
                End If
                Return mafRatios(nRec)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Periodicities not listed return True and leave every array untouched. Select Case takes the
    ''' first matching Case, so tick periods go to CalculateTicks and the second Case is reached
    ''' only for volume.
    ''' </summary>
    Private Function Calculate(ByVal nMaxNumBars As Integer, ByRef nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef adDate() As Date, ByRef adCloseDate() As Date, ByRef anTBO() As Integer) As Boolean
        Dim bResult As Boolean = True
        Select Case moPeriod.Periodicity
            Case enuPeriodicity.enuPeriodTicks
                bResult = CalculateTicks(nNumBars, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, adDate, adCloseDate, anTBO)
            Case enuPeriodicity.enuPeriodTicks, enuPeriodicity.enuPeriodVolume
                bResult = CalculateGeneric(nMaxNumBars, nNumBars, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, adDate, adCloseDate, anTBO)
            Case enuPeriodicity.enuPeriodHeikinAshi
                bResult = CalculateHeikinAshi(nMaxNumBars, nNumBars, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, adDate, adCloseDate, anTBO)
            Case enuPeriodicity.enuPeriodRenkoV2, enuPeriodicity.enuPeriodPointAndFigure, enuPeriodicity.enuPeriodRenko, enuPeriodicity.enuPeriodRange
                bResult = CalculateGenericEx(nMaxNumBars, nNumBars, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, adDate, adCloseDate, anTBO)
            Case Else
                Return True
        End Select
        Return bResult
    End Function

    ''' <summary>
    ''' Tick bars keep their OHLC and dates. ReDim without Preserve resets open interest to zeros
    ''' and sizes the close dates to nNumBars. With nNumBars 0 both arrays become empty and the loop
    ''' is skipped. adDate must hold at least nNumBars entries.
    ''' </summary>
    Private Function CalculateTicks(ByRef nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef adDate() As Date, ByRef adCloseDate() As Date, ByRef anTBO() As Integer) As Boolean
        ReDim afOpenInt(nNumBars - 1)
        ReDim adCloseDate(nNumBars - 1)
        ' Each tick's close date comes from a one-minute trade period.
        Dim oTradePeriod As INSTradePeriodPC = TradePeriod(enuPeriodicity.enuPeriodMinutes, 1)
        For i As Integer = 0 To nNumBars - 1
            adCloseDate(i) = oTradePeriod.MakeBarCloseDate(adDate(i))
        Next
        Return True
    End Function

    ''' <summary>
    ''' A scratch series with this one's symbol and period, sized for nInitialSize bars.
    ''' </summary>
    Private Function NewWorkDP(ByVal nInitialSize As Integer) As CDP
        Dim oDP As New CDP()
        ' bSetTradePeriodDP is False, so the scratch series does not register itself with the
        ' shared moTradePeriodPC through SetDP as the real series does.
        oDP.InitializeInternal(msSymbol, msCountry, msExchange, mnSymbolType, mdTickSize, moPeriod, moTradePeriodPC, moDPMgr, moCOTCmdtyData, moSeasonalityData, False)
        oDP.InitialSize = nInitialSize
        Return oDP
    End Function

    Private Function CalculateGeneric(ByVal nMaxNumBars As Integer, ByRef nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef adDate() As Date, ByRef adCloseDate() As Date, ByRef anTBO() As Integer) As Boolean
        ' Capacity covers the existing bars plus the larger of the input count and the requested
        ' maximum.
        Dim oDP As CDP = NewWorkDP(mlNumRec + Math.Max(nNumBars, nMaxNumBars))
        Dim nStartRec As Integer
        Dim nEndRec As Integer

        ' The ATR pass feeds closes from newest to oldest and stops once the scratch series holds
        ' 1.2 times nMaxNumBars bars. For example, with nMaxNumBars 500 it stops at 600 bars and
        ' that base index becomes the start. If the threshold is never reached, nStartRec stays 0.
        ' The bars built from the reversed feed are then thrown away with the disposed instance,
        ' and a fresh one is made for the forward pass.
        If mnCalcParamUnit = enuPriceUnit.enuPriceUnitATR Then
            For i As Integer = nNumBars - 1 To 0 Step -1
                oDP.ProcessTick(adDate(i), afClose(i), afVolume(i), False, True, 0)
                If oDP.NumRec >= 1.2 * nMaxNumBars Then
                    nStartRec = i
                    Exit For
                End If
            Next
            oDP.Dispose()
            oDP = NewWorkDP(mlNumRec + Math.Max(nNumBars, nMaxNumBars))
        End If

        ' When this series already has bars, its last bar and close date seed the scratch series
        ' so new ticks continue from it, and nStartRec stays as chosen above. Only an empty series
        ' gets its start snapped by AdjustStartRec.
        If mlNumRec > 0 Then
            oDP.AddBar(madDate(mlNumRec - 1), 0, mafOpen(mlNumRec - 1), mafHigh(mlNumRec - 1), mafLow(mlNumRec - 1), mafClose(mlNumRec - 1), mafVolume(mlNumRec - 1), mafOpenInt(mlNumRec - 1), False)
            oDP.madCloseDate(oDP.NumRec - 1) = madCloseDate(mlNumRec - 1)
        Else
            nStartRec = AdjustStartRec(TradePeriod(enuPeriodicity.enuPeriodDaily, 1), adDate, nNumBars, nStartRec)
        End If

        ' The last input bar is included only for EOD profiles or tick-based base periods;
        ' otherwise replay stops one bar earlier. Clamping to 0 keeps adDate(nEndRec) in range
        ' when only one bar is given.
        nEndRec = TIIf(goProfile.IsEODProfile OrElse moPeriod.BasePeriodicity = enuPeriodicity.enuPeriodTicks, nNumBars - 1, nNumBars - 2)
        If nEndRec < 0 Then
            nEndRec = 0
        End If

        For i As Integer = nStartRec To nEndRec
            oDP.ProcessTick(adDate(i), afClose(i), afVolume(i), False, True, 0)
        Next

        ' mdLastCalcDate becomes the date of the last base bar replayed, and NewBarInBasePC only
        ' reports base bars dated after it.
        mdLastCalcDate = adDate(nEndRec)
        mdOpenCalcDate = oDP.mdOpenCalcDate
        ' The caller's arrays are replaced by the scratch series' arrays. Close dates are cloned
        ' explicitly; the other arrays come from the Arr accessors.
        nNumBars = oDP.NumRec
        afOpen = oDP.ArrOpen()
        afHigh = oDP.ArrHigh()
        afLow = oDP.ArrLow()
        afClose = oDP.ArrClose()
        afVolume = oDP.ArrVolume()
        afOpenInt = oDP.ArrOpenInt
        adDate = oDP.ArrDate()
        If oDP.madCloseDate IsNot Nothing Then
            adCloseDate = CType(oDP.madCloseDate.Clone(), Date())
        End If
        anTBO = oDP.ArrTBO
        ' False means the replay produced no bars.
        Return oDP.NumRec > 0
    End Function

    Private Function CalculateHeikinAshi(ByVal nMaxNumBars As Integer, ByRef nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef adDate() As Date, ByRef adCloseDate() As Date, ByRef anTBO() As Integer) As Boolean
        ' Heikin-Ashi has no warm-up or seeding. nStartRec defaults to 0, so every input bar
        ' through the last is replayed with its full OHLC. anTBO is left as passed in.
        Dim oDP As CDP = NewWorkDP(nNumBars)
        Dim nStartRec As Integer
        Dim nEndRec As Integer = nNumBars - 1

        For i As Integer = nStartRec To nEndRec
            oDP.ProcessTickHeikinAshi(adDate(i), afOpen(i), afHigh(i), afLow(i), afClose(i), afVolume(i), True, False, 0)
        Next

        mdLastCalcDate = adDate(nEndRec)
        mdOpenCalcDate = oDP.mdOpenCalcDate
        nNumBars = oDP.NumRec
        afOpen = oDP.ArrOpen()
        afHigh = oDP.ArrHigh()
        afLow = oDP.ArrLow()
        afClose = oDP.ArrClose()
        afVolume = oDP.ArrVolume()
        afOpenInt = oDP.ArrOpenInt
        adDate = oDP.ArrDate()
        If oDP.madCloseDate IsNot Nothing Then
            adCloseDate = CType(oDP.madCloseDate.Clone(), Date())
        End If
        Return oDP.NumRec > 0
    End Function

    Private Function CalculateGenericEx(ByVal nMaxNumBars As Integer, ByRef nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef adDate() As Date, ByRef adCloseDate() As Date, ByRef anTBO() As Integer) As Boolean
        Dim oDP As CDP = NewWorkDP(mlNumRec + Math.Max(nNumBars, nMaxNumBars))
        Dim nStartRec As Integer
        Dim nEndRec As Integer
        Dim nMS As Integer

        ' The backward ATR pass replays each bar in reverse tick order when mbUseOHLCForNTB is
        ' set: close, then high then low for an up bar or low then high otherwise, then open.
        ' Later ticks are stamped nMS+1 ms after the bar date so ticks within one bar carry
        ' distinct times.
        If mnCalcParamUnit = enuPriceUnit.enuPriceUnitATR Then
            For i As Integer = nNumBars - 1 To 0 Step -1
                nMS = 0
                If mbUseOHLCForNTB Then
                    oDP.ProcessTick(adDate(i), afClose(i), afVolume(i), False, True, nMS)
                    If afClose(i) > afOpen(i) Then
                        oDP.ProcessTick(adDate(i).AddMilliseconds(nMS + 1), afHigh(i), afVolume(i), False, True, nMS)
                        oDP.ProcessTick(adDate(i).AddMilliseconds(nMS + 1), afLow(i), afVolume(i), False, True, nMS)
                    Else
                        oDP.ProcessTick(adDate(i).AddMilliseconds(nMS + 1), afLow(i), afVolume(i), False, True, nMS)
                        oDP.ProcessTick(adDate(i).AddMilliseconds(nMS + 1), afHigh(i), afVolume(i), False, True, nMS)
                    End If
                    oDP.ProcessTick(adDate(i).AddMilliseconds(nMS + 1), afOpen(i), afVolume(i), False, True, nMS)
                Else
                    oDP.ProcessTick(adDate(i), afClose(i), afVolume(i), False, True, nMS)
                End If
                ' The stop test here is strictly greater than 1.2 times nMaxNumBars, while
                ' CalculateGeneric stops at greater than or equal.
                If oDP.NumRec > 1.2 * nMaxNumBars Then
                    nStartRec = i
                    Exit For
                End If
            Next
            oDP.Dispose()
            oDP = NewWorkDP(mlNumRec + Math.Max(nNumBars, nMaxNumBars))
        End If

        If mlNumRec > 0 Then
            oDP.AddBar(madDate(mlNumRec - 1), 0, mafOpen(mlNumRec - 1), mafHigh(mlNumRec - 1), mafLow(mlNumRec - 1), mafClose(mlNumRec - 1), mafVolume(mlNumRec - 1), mafOpenInt(mlNumRec - 1), False)
            oDP.madCloseDate(oDP.NumRec - 1) = madCloseDate(mlNumRec - 1)
        Else
            nStartRec = AdjustStartRec(TradePeriod(enuPeriodicity.enuPeriodDaily, 1), adDate, nNumBars, nStartRec)
        End If

        nEndRec = TIIf(goProfile.IsEODProfile OrElse moPeriod.BasePeriodicity = enuPeriodicity.enuPeriodTicks, nNumBars - 1, nNumBars - 2)
        If nEndRec < 0 Then
            nEndRec = 0
        End If

        ' The forward replay turns each base bar into ticks. An up bar goes open, low, high,
        ' close; any other bar goes open, high, low, close. For example, O=10 H=12 L=9 C=11 feeds
        ' 10, 9, 12, 11. Without OHLC only the close is fed, stamped 1 ms after the bar date
        ' because nMS is 0.
        For i As Integer = nStartRec To nEndRec
            nMS = 0
            If mbUseOHLCForNTB Then
                oDP.ProcessTick(adDate(i), afOpen(i), afVolume(i), False, True, nMS)
                If afClose(i) > afOpen(i) Then
                    oDP.ProcessTick(adDate(i).AddMilliseconds(nMS + 1), afLow(i), afVolume(i), False, True, nMS)
                    oDP.ProcessTick(adDate(i).AddMilliseconds(nMS + 1), afHigh(i), afVolume(i), False, True, nMS)
                Else
                    oDP.ProcessTick(adDate(i).AddMilliseconds(nMS + 1), afHigh(i), afVolume(i), False, True, nMS)
                    oDP.ProcessTick(adDate(i).AddMilliseconds(nMS + 1), afLow(i), afVolume(i), False, True, nMS)
                End If
            End If
            oDP.ProcessTick(adDate(i).AddMilliseconds(nMS + 1), afClose(i), afVolume(i), False, True, nMS)
        Next

        mdLastCalcDate = adDate(nEndRec)
        mdOpenCalcDate = oDP.mdOpenCalcDate
        nNumBars = oDP.NumRec
        afOpen = oDP.ArrOpen()
        afHigh = oDP.ArrHigh()
        afLow = oDP.ArrLow()
        afClose = oDP.ArrClose()
        afVolume = oDP.ArrVolume()
        afOpenInt = oDP.ArrOpenInt
        adDate = oDP.ArrDate()
        If oDP.madCloseDate IsNot Nothing Then
            adCloseDate = CType(oDP.madCloseDate.Clone(), Date())
        End If
        anTBO = oDP.ArrTBO
        Return oDP.NumRec > 0
    End Function

    ''' <summary>
    ''' The trading-day span from nStartRec to the last bar picks the boundary granularity. At 500
    ''' days or more the start moves to the first year change. From 120 to 499 it moves to the
    ''' second month change, and from 60 to 119 to the first month change. From 30 to 59 it moves to
    ''' the second bar dated Monday, and from 10 to 29 to the first. From 4 to 9 it moves to the
    ''' second day change, and under 4 to the first day change. For example, 90 trading days
    ''' starting mid-March move the start to the first April bar. If no boundary is found, nStartRec
    ''' comes back unchanged, and fewer than two records give 0.
    ''' </summary>
    Private Function AdjustStartRec(ByVal oDailyTP As INSTradePeriodPC, ByVal adDate() As Date, ByVal nNumRec As Integer, ByVal nStartRec As Integer) As Integer
        Dim nCount As Integer
        If nNumRec < 2 Then
            Return 0
        End If

        Dim nDays As Integer = oDailyTP.NumTradeBarsBetween(adDate(nStartRec), adDate(nNumRec - 1))
        For i As Integer = nStartRec + 1 To nNumRec - 1
            If nDays >= 500 Then
                If adDate(i).Year <> adDate(i - 1).Year Then
                    nStartRec = i
                    Exit For
                End If
            ElseIf nDays >= 120 Then
                If adDate(i).Month <> adDate(i - 1).Month Then
                    nCount += 1
                    If nCount >= 2 Then
                        nStartRec = i
                        Exit For
                    End If
                End If
            ElseIf nDays >= 60 Then
                If adDate(i).Month <> adDate(i - 1).Month Then
                    nStartRec = i
                    Exit For
                End If
            ElseIf nDays >= 30 Then
                If adDate(i).DayOfWeek = DayOfWeek.Monday Then
                    nCount += 1
                    If nCount >= 2 Then
                        nStartRec = i
                        Exit For
                    End If
                End If
            ElseIf nDays >= 10 Then
                If adDate(i).DayOfWeek = DayOfWeek.Monday Then
                    nStartRec = i
                    Exit For
                End If
            ElseIf nDays >= 4 Then
                If adDate(i).Day <> adDate(i - 1).Day Then
                    nCount += 1
                    If nCount >= 2 Then
                        nStartRec = i
                        Exit For
                    End If
                End If
            Else
                If adDate(i).Day <> adDate(i - 1).Day Then
                    nStartRec = i
                    Exit For
                End If
            End If
        Next
        Return nStartRec
    End Function

    Private Sub InitializeInternal(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oPeriod As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As CCOTCommodityDataBase, ByVal oSeasonalityData As CSeasonalityBase, ByVal bSetTradePeriodDP As Boolean)
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        mdTickSize = dTickSize
        moPeriod = oPeriod
        moTradePeriodPC = oTradePeriod
        mbUpdateOnTicks = False
        ' Period parameters are parsed only for non-time-based periodicities that take them.
        ' Point-and-figure gets at least 1 for mfUserParam1 when the parsed value is zero or
        ' negative.
        If CPeriod.IsNonTimeBased(moPeriod.Periodicity) Then
            If CPeriod.HasParameters(moPeriod.Periodicity) Then
                CPeriod.ParsePeriodParams(moPeriod.Parameters, mnCalcParamUnit, mfCalcParam, mnCalcATRPeriods, mfUserParam1, mbUpdateOnTicks)
                If moPeriod.Periodicity = enuPeriodicity.enuPeriodPointAndFigure AndAlso mfUserParam1 <= 0 Then
                    mfUserParam1 = 1
                End If
            End If
            If bSetTradePeriodDP Then
                moTradePeriodPC.SetDP(Me)
            End If
        End If
        moDPMgr = oDPMgr
        moCOTCmdtyData = oCOTCmdtyData
        moSeasonalityData = oSeasonalityData
        mcolChildDPs = New Dictionary(Of String, CDP)
        ' Bad-tick filtering is off for forex, fund and index symbols and on for every other type.
        mbFilterBadTicks = mnSymbolType <> enuSymbolType.enuSymbolTypeForex AndAlso mnSymbolType <> enuSymbolType.enuSymbolTypeFund AndAlso Not (mnSymbolType = enuSymbolType.enuSymbolTypeIndex)
        mdOpenCalcDate = Date.MinValue
        ' OHLC replay is on only when the global calculation-price setting for this bar type is
        ' open-high-low-close. CalculateGenericEx reads this flag to choose between four ticks and
        ' one tick per bar.
        mbUseOHLCForNTB = (moPeriod.Periodicity = enuPeriodicity.enuPeriodRenko AndAlso goGlobals.RenkoCalculationPrice = enuNTBCalcPrice.enuOpenHighLowClose) OrElse _
                          (moPeriod.Periodicity = enuPeriodicity.enuPeriodRenkoV2 AndAlso goGlobals.RenkoCalculationPrice = enuNTBCalcPrice.enuOpenHighLowClose) OrElse _
                          (moPeriod.Periodicity = enuPeriodicity.enuPeriodRange AndAlso goGlobals.RangeBarCalculationPrice = enuNTBCalcPrice.enuOpenHighLowClose) OrElse _
                          (moPeriod.Periodicity = enuPeriodicity.enuPeriodPointAndFigure AndAlso goGlobals.PFCalculationPrice = enuNTBCalcPrice.enuOpenHighLowClose)
        ' Variable tick size applies only when the trade period reports a tick size of 0 and the
        ' exchange is ASX, compared case-insensitively.
        mbVariableTickSize = moTradePeriodPC.TickSize = 0 AndAlso String.Compare(msExchange, "ASX", True) = 0
    End Sub

    ''' <summary>
    ''' NewBarInBasePC needs at least two base bars. Once the newest base bar is dated after
    ''' mdLastCalcDate, it returns the previous base bar and advances mdLastCalcDate, so each new
    ''' base bar is reported only once. On False the ByRef outputs are left untouched.
    ''' </summary>
    Private Function NewBarInBasePC(ByRef dTime As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fLast As Single, ByRef fVolume As Single) As Boolean
        Dim oBaseDP As CNSDPBase = GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, moPeriod.BasePeriodicity, moPeriod.BaseCompression)
        If oBaseDP Is Nothing OrElse oBaseDP.NumRec < 2 Then
            Return False
        End If

        Dim dLastDate As Date = oBaseDP.Date(oBaseDP.NumRec - 1)
        If dLastDate <= mdLastCalcDate Then
            Return False
        End If

        mdLastCalcDate = dLastDate
        dTime = oBaseDP.Date(oBaseDP.NumRec - 2)
        fOpen = oBaseDP.Open(oBaseDP.NumRec - 2)
        fHigh = oBaseDP.High(oBaseDP.NumRec - 2)
        fLow = oBaseDP.Low(oBaseDP.NumRec - 2)
        fLast = oBaseDP.Close(oBaseDP.NumRec - 2)
        fVolume = oBaseDP.Volume(oBaseDP.NumRec - 2)
        Return True
    End Function

    ''' <summary>
    ''' Unlike NewBarInBasePC, this always returns the newest base bar when at least two exist, and
    ''' bNewBar says whether its date passed mdLastCalcDate. mdLastCalcDate is overwritten on every
    ''' successful call. The base series is looked up by symbol rather than through GetDP.
    ''' </summary>
    Private Function GetBarFromBasePC(ByRef dTime As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fLast As Single, ByRef fVolume As Single, ByRef bNewBar As Boolean) As Boolean
        Dim oBaseDP As CNSDPBase = GetDPExEx(msSymbol, msCountry, msExchange, mnSymbolType, moPeriod.BasePeriodicity, moPeriod.BaseCompression, False)
        If oBaseDP Is Nothing OrElse oBaseDP.NumRec < 2 Then
            Return False
        End If

        Dim dLastDate As Date = oBaseDP.Date(oBaseDP.NumRec - 1)
        bNewBar = dLastDate > mdLastCalcDate
        mdLastCalcDate = dLastDate
        dTime = oBaseDP.Date(oBaseDP.NumRec - 1)
        fOpen = oBaseDP.Open(oBaseDP.NumRec - 1)
        fHigh = oBaseDP.High(oBaseDP.NumRec - 1)
        fLow = oBaseDP.Low(oBaseDP.NumRec - 1)
        fLast = oBaseDP.Close(oBaseDP.NumRec - 1)
        fVolume = oBaseDP.Volume(oBaseDP.NumRec - 1)
        Return True
    End Function

    ''' <summary>
    ''' Re-sorts the chain by the last close at most once per 60 seconds unless forced. The sort date starts at
    ''' Date.MinValue, so the first call always sorts.
    ''' </summary>
    Public Sub SortOptionChain(ByVal bForce As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Sorting needs at least one bar and attached option data. The last close is passed to
            ' the sort and also saved in mfLastOptionSortPrice.
            If NumRec > 0 AndAlso moOptionData IsNot Nothing Then
                Dim dNow As Date = Now
                Dim tsElapsed As TimeSpan = dNow.Subtract(mdLastOptionChainSorted)
                If bForce OrElse tsElapsed.TotalSeconds > 60 Then
                    moOptionData.Sort(Close(NumRec - 1), Nothing, True)
                    mdLastOptionChainSorted = Now
                    mfLastOptionSortPrice = Close(NumRec - 1)
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
End Class
