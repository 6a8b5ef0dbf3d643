''' <summary>
''' Computes a fixed protective stop for a WaveTrader trade: a pivot level found before entry,
''' pushed further from price by a cushion measured in ATR multiples, percent, forex pips or raw
''' price. GetLongPivot and GetShortPivot replay the library's WT pivot indicator from the start of
''' the data up to the bar before entry and return the latest pivot it reported, or fail so that
''' callers fall back to 2% beyond the entry price. CalculateExit uses that level to find the first
''' bar that reaches it, Plot draws the same level for each trade in the signal list, and
''' CalculateParam works backwards from a requested stop level to a Cushion value. The three
''' parameters are read by index: 0 Sensitivity, 1 ATR Periods, 2 Cushion.
''' </summary>
Public Class CWTPivotStop
    Inherits EldeLin.CStopBase

    ''' <summary>
    ''' Builds parallel descriptor arrays and hands them to the base class initializers. Each
    ''' parameter array has one entry per parameter in the same order (Sensitivity, ATR Periods,
    ''' Cushion), so all are three long to match nPIVOTSTOP_PARAMCOUNT. The display arrays have one
    ''' entry for the single plotted output.
    ''' </summary>
    Public Sub New()
        Dim sDesc As String = "Signals an exit when price moves below the recent high/low pivot "
        Const nPIVOTSTOP_PARAMCOUNT As Short = 3
        Dim asOutputNames() As String = {"Stop Level"}
        Dim aclrLine() As System.Drawing.Color = {System.Drawing.Color.Red}
        Dim aenuStyleLine() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim anWidthLine() As Short = {1}

        Dim asParamNames() As String = {"Sensitivity", "ATR Periods", "Cushion"}
        Dim aenuParamTypes() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypePeriod, EldeLin.enuParamType.enuParamTypeFloat}
        ' The defaults give a Sensitivity of 1, a 14-bar ATR and a Cushion of 1. When the price
        ' unit is ATR, that places the stop one ATR beyond the pivot.
        Dim afDefaultValues() As Single = {1, 14, 1}
        Dim afMinValues() As Single = {0, 1, 0}
        Dim afMaxValues() As Single = {5, 500, 10}
        Dim afOptStart() As Single = {0, 1, 0}
        Dim afOptEnd() As Single = {5, 500, 10}
        Dim afIncrements() As Single = {1, 1, 1}
        Dim abInSystem() As Boolean = {False, False, False}
        Dim abVisible() As Boolean = {False, False, False}

        '--------------------------------------------
        '-- Initialize Properties
        '--------------------------------------------
        'Note: each declaration must be on a sigle line for the automatic header updates.
        Call InitializeStop( _
                False, _
                True, _
                EldeLin.enuPriceUnit.enuPriceUnitATR, _
                EldeLin.enuTerm.enuTermShort, _
                False, _
                True, _
                False, _
                EldeLin.INSStops.enuEntryCalcOptions.enuEntry, _
                False)
        Call InitializeDescription("WaveTrader Pivot Stop", "WT-Stop", sDesc, "WTP")
        Call InitializeDisplaySettings(1, asOutputNames, aclrLine, _
                                       aenuStyleLine, anWidthLine)
        Call InitializeParameters(nPIVOTSTOP_PARAMCOUNT, asParamNames, aenuParamTypes, _
                                  afDefaultValues)
        Call InitializeParameterDisplaySettings(afMinValues, afMaxValues, abVisible)
        Call InitializeOptimization(afOptStart, afOptEnd, afIncrements, abInSystem)
    End Sub


    ''' <summary>
    ''' Sets a fixed stop for one open trade and moves tExitInfo.nExitBar back to the first bar that
    ''' reaches it. It returns without touching tExitInfo when there is no entry record or when ATR
    ''' Periods converts to less than 1. The level is the pivot (or 2% beyond fEntryPrice if none is
    ''' usable), moved away from price by the Cushion buffer. Current and next loss levels are set
    ''' equal, so the stop does not trail.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                                       ByVal oDP As EldeLin.CNSDPBase, _
                                       ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                       ByVal lEntryRec As Integer, _
                                       ByVal fEntryPrice As Single, _
                                       ByVal bCloseThruStop As Boolean, _
                                       ByVal anLongAdvisor() As Short, _
                                       ByVal anShortAdvisor() As Short, _
                                       ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)

        Dim fStopLevel As Single
        Dim fBuffer As Single
        Dim afIntra() As Single
        Dim afLow() As Single
        Dim k As Integer

        ReDim afIntra(oDP.NumRec - 1)
        ReDim afLow(oDP.NumRec - 1)

        'NO EXIT IF FLAT!
        If lEntryRec <= 0 OrElse CInt(mafParamValue(1)) < 1 Then
            Exit Sub 'initial stop only (immediate auto exit)
        End If

        'get longterm pivot high/low
        If bLong Then
            ' The pivot search looks only at bars before lEntryRec. Fallback example: a long entry
            ' at 50 with no usable pivot gives a base level of 49 before the buffer.
            If Not GetLongPivot(oDP, oIndicators, lEntryRec, fStopLevel) Then
                fStopLevel = 0.98 * fEntryPrice
            End If
        Else
            If Not GetShortPivot(oDP, oIndicators, lEntryRec, fStopLevel) Then
                fStopLevel = 1.02 * fEntryPrice
            End If
        End If

        'get buffer in dollars
        If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
            ' ATR is taken on the bar before entry. Example: a Cushion of 1.5 with an ATR of 0.40
            ' gives a buffer of 0.60.
            fBuffer = mafParamValue(2) * oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
        ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
            ' The percent is of the pivot level, not of the entry price: a pivot of 80 with a
            ' Cushion of 2 gives 1.60.
            fBuffer = fStopLevel * (mafParamValue(2) / 100)
        ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
            ' Pip units apply only to forex symbols. A pip setting on any other symbol falls
            ' through to the raw price amount below.
            fBuffer = mafParamValue(2) * CSng(oDP.ProfitData.Pip)
        Else
            fBuffer = mafParamValue(2)
        End If

        ' Long stops move down by the buffer and short stops move up. Example: a pivot of 100 with
        ' a buffer of 0.60 gives 99.40 for a long and 100.60 for a short.
        fStopLevel = fStopLevel - CSng(IIf(bLong, fBuffer, -fBuffer))

        'set exit and early exit values
        tExitInfo.bActive = True
        tExitInfo.fCurrentLossLevel = fStopLevel
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

        'Long Trade
        Dim nRec As Integer = tExitInfo.nExitBar - lEntryRec
        Dim afHighData() As Single
        Dim afLowData() As Single

        ' With bCloseThruStop, only closes count as reaching the stop, so both scans read the
        ' close series. Otherwise longs test lows and shorts test highs.
        If bCloseThruStop Then
            afHighData = oDP.ArrClose
            afLowData = oDP.ArrClose
        Else
            afHighData = oDP.ArrHigh
            afLowData = oDP.ArrLow
        End If

        If bLong Then
            ' Scans from the entry bar through the incoming exit bar inclusive, and the first bar
            ' at or below the stop becomes the exit bar. If no bar reaches it, nExitBar keeps its
            ' incoming value while the stop levels stay set.
            For k = lEntryRec To tExitInfo.nExitBar
                If afLowData(k) <= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = k
                    tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss 'WaveTrader Stop
                    Exit Sub
                End If
            Next
        Else
            ' The short side mirrors the long scan: the first bar whose high (or close) is at or
            ' above the stop ends the trade.
            For k = lEntryRec To tExitInfo.nExitBar
                If afHighData(k) >= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = k
                    tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss 'WaveTrader Stop
                    Exit Sub
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Draws one horizontal stop line per trade returned by oSignals, from entry to exit. The line
    ''' sits at the same level CalculateExit computes: the pivot or the 2% fallback, then moved by
    ''' the Cushion buffer.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)


        Dim fBuffer As Single
        Dim afIntra() As Single
        Dim afLow() As Single

        ReDim afIntra(oDP.NumRec - 1)
        ReDim afLow(oDP.NumRec - 1)

        If oDP.NumRec <= 0 Then Exit Sub

        Dim nEntry As Integer
        Dim nExit As Integer
        Dim bLong As Boolean
        Dim fEntryPrice As Single
        Dim fStopLevel As Single
        Dim nStartRec As Integer
        Dim nEndRec As Integer
        Dim bKeepLooking As Boolean

        ' The trade walk starts at record 0, and each later call resumes from the previous exit,
        ' so trades are visited in order. The loop ends when GetNextTrade returns False, and an
        ' entry at or before record 0 means nothing is drawn at all.
        bKeepLooking = oSignals.GetNextTrade(0, nEntry, nExit, nEndRec, nStartRec, fEntryPrice, bLong)
        If nEntry <= 0 Then Exit Sub

        Do While bKeepLooking
            If bLong Then
                'get pivot high/low
                If Not GetLongPivot(oDP, oIndicators, nEntry, fStopLevel) Then _
                    fStopLevel = 0.98 * fEntryPrice

                'get buffer in dollars
                If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
                    fBuffer = mafParamValue(2) * oDP.ATREx(nEntry - 1, CInt(mafParamValue(1)))
                ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
                    fBuffer = fStopLevel * (mafParamValue(2) / 100)
                ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
                    fBuffer = mafParamValue(2) * CSng(oDP.ProfitData.Pip)
                Else
                    fBuffer = mafParamValue(2)
                End If
                ' The long stop sits below the pivot; the short branch adds the buffer instead.
                fStopLevel = fStopLevel - fBuffer

                'plot the stop
                oPlot.PlotPriceLine(nEntry, fStopLevel, nExit, fStopLevel, manLineColor(0), LineStyle(0), LineWidth(0))
            Else
                If Not GetShortPivot(oDP, oIndicators, nEntry, fStopLevel) Then _
                    fStopLevel = 1.02 * fEntryPrice

                'get buffer in dollars
                If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
                    fBuffer = mafParamValue(2) * oDP.ATREx(nEntry - 1, CInt(mafParamValue(1)))
                ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
                    fBuffer = fStopLevel * (mafParamValue(2) / 100)
                ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
                    fBuffer = mafParamValue(2) * CSng(oDP.ProfitData.Pip)
                Else
                    fBuffer = mafParamValue(2)
                End If

                fStopLevel = fStopLevel + fBuffer

                'plot the stop
                oPlot.PlotPriceLine(nEntry, fStopLevel, nExit, fStopLevel, manLineColor(0), manLineStyle(0), manLineWidth(0))
            End If

            'look for another stop
            bKeepLooking = oSignals.GetNextTrade(nExit, nEntry, nExit, nEndRec, nStartRec, fEntryPrice, bLong)

        Loop 'while keep looking

    End Sub

    ''' <summary>
    ''' Returns fixed text that does not reflect the parameter values.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim sSummaryString As String = "Wave Trader Stop"

            Return sSummaryString
        End Get
    End Property

    ''' <summary>
    ''' Inverse of the buffer calculation: given a desired fStopLevel, it finds the pivot the same
    ''' way as CalculateExit and stores in Cushion (parameter 2) the distance from the pivot to that
    ''' level, in the current unit. Example for a long: pivot 100 and requested stop 98 give a
    ''' distance of 2, so Cushion becomes 4 with an ATR of 0.5, or 2 with the percent unit. A stop
    ''' level of zero or below, or no entry record, leaves Cushion unchanged.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, _
                               ByVal oDP As EldeLin.CNSDPBase, _
                               ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                               ByVal lEntryRec As Integer, _
                               ByVal lEndRec As Integer, _
                               ByVal bLong As Boolean)

        Dim fDollarAmount As Single
        Dim fPivotStop As Single
        Dim fATR As Single


        'NO EXIT IF FLAT!
        If fStopLevel <= 0F OrElse lEntryRec <= 0 Then
            Exit Sub 'initial stop only (immediate auto exit)
        End If

        'get longterm pivot high/low
        If bLong Then
            If Not GetLongPivot(oDP, oIndicators, lEntryRec, fPivotStop) Then _
                fPivotStop = 0.98 * fEntryValue
        Else
            If Not GetShortPivot(oDP, oIndicators, lEntryRec, fPivotStop) Then _
                fPivotStop = 1.02 * fEntryValue
        End If

        ' The distance is taken in the losing direction from the pivot. For a long, 100 against 98
        ' gives 2; for a short, 100 against 103 gives 3.
        fDollarAmount = CSng(IIf(bLong, fPivotStop - fStopLevel, fStopLevel - fPivotStop))

        If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))

            ' Only a finite, positive ATR is used as a divisor; otherwise Cushion keeps its
            ' previous value.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                mafParamValue(2) = fDollarAmount / fATR
            End If
        ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
            ' The percent is relative to the pivot, matching how CalculateExit applies it.
            mafParamValue(2) = CSng(100 * fDollarAmount / fPivotStop)
        ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
            mafParamValue(2) = CSng(fDollarAmount / CSng(oDP.ProfitData.Pip))
        Else
            mafParamValue(2) = fDollarAmount
        End If

    End Sub

    ''' <summary>
    ''' Only Cushion (index 2) is reported as adjustable, which is the one parameter CalculateParam
    ''' rewrites.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Return (nParamIndex = 2)
        End Get
    End Property


    ''' <summary>
    ''' Replays the WT pivot indicator over bars nPeriods through nEntry-1 and returns in fStop the
    ''' pivot level that applied on the bar before entry. It returns False when the data or the
    ''' entry bar is too early for a full window, when the volatility series cannot be built, or
    ''' when the chosen level fails the close check below. Callers then ignore fStop and use the 2%
    ''' fallback.
    ''' </summary>
    Friend Function GetLongPivot(ByRef odp As EldeLin.CNSDPBase, _
                                 ByRef oIndicators As EldeLin.CIndicatorLibBase, _
                                 ByRef nEntry As Integer, _
                                 ByRef fStop As Single) As Boolean

        Dim nNUMPIVOTS As Integer = 1
        Dim fSens As Single
        Dim nPeriods As Integer
        Dim fCushion As Single
        Dim nBase As Integer
        Dim nHiDays() As Integer
        Dim nLoDays() As Integer
        Dim arrVol() As Single
        Dim arrStops() As Single
        Dim arrDates() As Single
        Dim arrTrueHi() As Single
        Dim nMidDay As Integer
        Dim bPreviouslyLong As Boolean
        Dim fHighs() As Single
        Dim fLows() As Single
        Dim fCloses() As Single
        Dim nIndex As Integer
        Dim fSupp As Single
        Dim fPrevSupp As Single

        'Assign Parameters
        fSens = ParameterValue(0)
        fCushion = ParameterValue(2)

        'Dimension Arrays
        ReDim nHiDays(nNUMPIVOTS + 1)
        ReDim nLoDays(nNUMPIVOTS + 1)
        ReDim arrVol(odp.NumRec - 1)
        ReDim arrTrueHi(nNUMPIVOTS + 1)
        ReDim arrDates(nNUMPIVOTS + 1)
        ReDim arrStops(odp.NumRec - 1)

        'Calculate Pivits

        'Calculate Window
        nPeriods = 2 * CInt(ParameterValue(1)) + 1

        'Check for no pivots
        If nPeriods > odp.NumRec - 1 Then Exit Function

        If nEntry <= nPeriods Then
            GetLongPivot = False
            Exit Function
        End If

        fHighs = odp.ArrHigh
        fLows = odp.ArrLow
        fCloses = odp.ArrClose

        'Set initial Stops
        If Not oIndicators.indWildersVolatility(0, odp.NumRec, fHighs, fLows, fCloses, CInt(ParameterValue(1)), arrVol) Then Exit Function

        ' The volatility series over ATR Periods, built for all records into arrVol, feeds each
        ' per-bar call. The initializer sets the running state (nBase, fSupp, nMidDay, the day and
        ' pivot arrays, and the flag), which is then passed into every indWTPivots call in bar
        ' order.
        Call oIndicators.indInitializeWTPivots(fHighs, fLows, fCloses, nBase, fSupp, nMidDay, nHiDays, arrTrueHi, nLoDays, arrDates, bPreviouslyLong, nNUMPIVOTS, nPeriods)

        ' Now add the pivots
        For nIndex = nPeriods To nEntry - 1

            ' Each call advances the pivot state by one bar and is given the full close series
            ' along with the current index.
            Call oIndicators.indWTPivots(fHighs(nIndex), fLows(nIndex), fCloses(nIndex), fCloses, nIndex, nBase, fSupp, nMidDay, nHiDays, arrTrueHi, nLoDays, arrDates, fSens, bPreviouslyLong, arrVol)

            ' A raised flag means a new pivot was reported on this bar. Its value in arrTrueHi(0)
            ' becomes the carried level, and the flag is cleared so a later call can raise it
            ' again.
            If bPreviouslyLong Then
                fPrevSupp = arrTrueHi(0)
                bPreviouslyLong = False
            End If

            ' Every bar records the level carried so far; bars before the first reported pivot
            ' store 0.
            arrStops(nIndex) = fPrevSupp

        Next

        ' If no low pivot has formed yet (0 carried) or the prior close is already below the carried
        ' pivot, the current fSupp is used instead, as the short side does. A stop still above that
        ' close is rejected, so the caller uses its fallback.
        fStop = CSng(IIf(arrStops(nEntry - 1) = 0 OrElse fCloses(nEntry - 1) < arrStops(nEntry - 1), fSupp, arrStops(nEntry - 1)))
        If fCloses(nEntry - 1) < fStop Then Exit Function

        Return True

    End Function

    ''' <summary>
    ''' Mirror of GetLongPivot for shorts. It replays the same indicator, carries the level reported
    ''' in the array passed after nLoDays, and returns in fStop the level for the bar before entry.
    ''' It fails under the same window and volatility checks, or when the level lies below the prior
    ''' close.
    ''' </summary>
    Friend Function GetShortPivot(ByRef odp As EldeLin.CNSDPBase, _
                                  ByRef oIndicators As EldeLin.CIndicatorLibBase, _
                                  ByRef nEntry As Integer, _
                                  ByRef fStop As Single) As Boolean

        Dim nNUMPIVOTS As Integer = 1
        Dim fSens As Single
        Dim nPeriods As Integer
        Dim fCushion As Single
        Dim nBase As Integer
        Dim nHiDays() As Integer
        Dim nLoDays() As Integer
        Dim arrVol() As Single
        Dim arrStops() As Single
        Dim arrDates() As Single
        Dim arrTrueLo() As Single
        Dim nMidDay As Integer
        Dim bPreviouslyHigh As Boolean
        Dim fHighs() As Single
        Dim fLows() As Single
        Dim fCloses() As Single
        Dim nIndex As Integer
        Dim fRes As Single
        Dim fPrevRes As Single

        'Assign Parameters
        fSens = ParameterValue(0)
        fCushion = ParameterValue(2)

        'Dimension Arrays
        ReDim nHiDays(nNUMPIVOTS + 1)
        ReDim nLoDays(nNUMPIVOTS + 1)
        ReDim arrVol(odp.NumRec - 1)
        ReDim arrDates(nNUMPIVOTS + 1)
        ReDim arrTrueLo(nNUMPIVOTS + 1)
        ReDim arrStops(odp.NumRec - 1)

        'Calculate Pivits

        'Calculate Window
        nPeriods = 2 * CInt(ParameterValue(1)) + 1

        'Check for no pivots
        If nPeriods > odp.NumRec - 1 Then Exit Function

        If nEntry <= nPeriods Then
            GetShortPivot = False
            Exit Function
        End If

        fHighs = odp.ArrHigh
        fLows = odp.ArrLow
        fCloses = odp.ArrClose

        'Set initial Stops
        If Not oIndicators.indWildersVolatility(0, odp.NumRec, fHighs, fLows, fCloses, CInt(ParameterValue(1)), arrVol) Then Exit Function

        ' The array order differs from the long side: here arrDates follows nHiDays and arrTrueLo
        ' follows nLoDays, so the carried value is read from the array paired with nLoDays.
        Call oIndicators.indInitializeWTPivots(fHighs, fLows, fCloses, nBase, fRes, nMidDay, nHiDays, arrDates, nLoDays, arrTrueLo, bPreviouslyHigh, nNUMPIVOTS, nPeriods)

        ' Now add the pivots
        For nIndex = nPeriods To nEntry - 1

            Call oIndicators.indWTPivots(fHighs(nIndex), fLows(nIndex), fCloses(nIndex), fCloses, nIndex, nBase, fRes, nMidDay, nHiDays, arrDates, nLoDays, arrTrueLo, fSens, bPreviouslyHigh, arrVol)

            If bPreviouslyHigh Then
                fPrevRes = arrTrueLo(0)
                bPreviouslyHigh = False
            End If

            arrStops(nIndex) = fPrevRes

        Next

        ' If the prior close is already above the carried level (including when none has formed
        ' yet and 0 is carried), the current fRes is used instead. Example: with a close of 105, a
        ' carried level of 103 and an fRes of 104, fStop becomes 104, which the next line rejects
        ' because it is below 105.
        fStop = CSng(IIf(fCloses(nEntry - 1) > arrStops(nEntry - 1), fRes, arrStops(nEntry - 1)))
        If fStop < fCloses(nEntry - 1) Then Exit Function

        Return True

    End Function


End Class
