' Computes a VWAP-band profit target for a long or short trade, then reports or draws the first
' bar where price reaches it. CalculateExit and Plot each ask CVWAPBandsIndicator.indVWAPBands for
' seven band arrays over all bars. Both pass those arrays to CalcExitInternal, which picks one
' band, walks bars from entry and gets each bar's level from GetStop and CalcStop. CalculateExit
' handles one live trade and writes the exit into tExitInfo. Plot repeats the walk for every trade
' from the signals object and draws each one as a polyline. Both return early when ATR Period is
' not positive and the unit is percent.
Imports System.Diagnostics
Imports System.Drawing
Imports EldeLin

Public Class CVWAPProfitStop
    Inherits CStopBase
#Region " Class Level Constants "
	''' <summary>
	''' Summary returns this text for every price unit, including units that trip its debug assert.
	''' </summary>
	Private Const SUMMARY_BASE = "Profit Target Loss Stop based on VWAP bands"
#End Region

#Region " Constructors "
	''' <summary>
	''' The eight parameter positions are the mafParamValue indexes read later: 0 Boundary, 1
	''' Boundary Periods, 2 Method, 3 Use Band, 4 and 5 band Periods and Deviations, 6 Cushion in
	''' ATRs, 7 ATR Period.
	''' </summary>
	Public Sub New()
		' Parameters are InLine, OnClose, Unit, Continuous
		' Parameters are LongExec, ShortExec, UseStopMAE, TickSizesOnStops, MAEIncludesCurrentBar
		InitializeStop(False, True, enuPriceUnit.enuPriceUnitPercent, False, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
		InitializeDescription("VWAP Profit Target Stop", "VWAP Profit Target Stop", _
		 "Uses the VWAP bands to identify profit target levels", "VWAP-PT")
		' Number of, names of, colors of,
		'  line styles, widths for Ratio
		Dim asLineNames() As String = {"Profit Target Level"}
		Dim anLineColors() As Color = {Color.Green}
		Dim anLineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
		Dim anLineWidths() As Short = {1}
		InitializeDisplaySettings(asLineNames.Length, asLineNames, anLineColors, _
		 anLineStyles, anLineWidths)
		' Name, Type, Min, Def, Max, Step, Format
		InitializeParameters(8, New String() {"Boundary", _
											   "Boundary Periods", _
											   "Method", _
											   "Use Band", _
											   "Periods (Bands)", _
											   "Deviations (Bands)", _
											   "Cushion (ATRs)", "ATR Period"}, _
											   New enuParamType() {enuParamType.enuParamTypeEnum, _
															   enuParamType.enuParamTypeInteger, _
															   enuParamType.enuParamTypeEnum, _
															   enuParamType.enuParamTypeEnum, _
															   enuParamType.enuParamTypeInteger, _
															   enuParamType.enuParamTypeFloat, _
															   enuParamType.enuParamTypeFloat, _
															   enuParamType.enuParamTypeInteger}, _
            New Single() {1, 1, 1, 0, 100, 1, 0.1, 14})
		' The last label set is the Use Band choice: 0 selects the VWAP slot, and 1 to 3 are
		' offsets that GetVWAPBand applies on either side of it.
		InitializeParameterDisplaySettings(New Single() {1, 1, 1, 0, 1, 0, 0.1, 1}, _
			New Single() {3, 100, 3, 3, 300, 3, 10, 100}, _
			New Boolean() {False, False, False, False, False, False, False}, _
			New Integer() {4, 0, 3, 4}, _
			New Integer()() { _
							New Integer() {1, 2, 3, 4}, _
							New Integer() {0, 0, 0}, _
							New Integer() {1, 2, 3}, _
							New Integer() {0, 1, 2, 3}}, _
			New String()() { _
							New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}, _
							New String() {"", "", ""}, _
							New String() {"1. ABS(VWAP - Close)", "2. VWAP - Close", "3. Close"}, _
							New String() {"0 - VWAP", "1 - First", "2 - Second", "3 - Third"}})

		' Only band Periods, Cushion and ATR Period are flagged for optimization; for example,
		' Periods runs from 1 to 300 in steps of 25.
		InitializeOptimization(New Single() {1, 1, 1, 0, 1, 0, 0.1, 1}, _
			New Single() {3, 100, 3, 3, 300, 3, 3, 100}, _
			New Single() {1, 1, 1, 1, 25, 0.1, 0.5, 1}, _
			New Boolean() {False, False, False, False, True, False, True, True})
	End Sub
#End Region

#Region " Overrides "
	''' <summary>
	''' Builds the bands over every bar, then lets CalcExitInternal overwrite tExitInfo with the
	''' exit bar and profit levels, without plotting.
	''' </summary>
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
		 ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
		 ByVal lEntryRec As Integer, ByVal fEntryValue As Single, _
		 ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, _
		 ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)

		' Seven slots that indVWAPBands is given to fill; CalcExitInternal treats slot 3 as the
		' VWAP line and the slots on each side of it as bands.
		Dim afBands(6)() As Single
        Dim nStop As Integer
        Dim anRecsForPlot() As Integer

        ' No position, exit
		If lEntryRec <= 0 Then Exit Sub

		' Avoid Empty Input On PowerUserStops. VWAP Lib: Use Unit=Percent for real-time results.
		If mafParamValue(7) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitPercent Then Exit Sub

        ' Boundary is passed one above its stored value, so the default 1 goes in as 2; a False
        ' return leaves tExitInfo untouched.
        If Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, _
            mafParamValue(0) + 1, _
             mafParamValue(1), mafParamValue(2), _
             mafParamValue(4), mafParamValue(5), _
             oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), _
              afBands(0), afBands(1), afBands(2), afBands(3), afBands(4), afBands(5), afBands(6), _
             anRecsForPlot) Then Exit Sub
        ' Calc stop thru entire data range
        nStop = oDP.NumRec - 1 : If nStop > tExitInfo.nExitBar Then nStop = tExitInfo.nExitBar
        ' With 500 bars and an nExitBar of 320, the walk runs from lEntryRec to 320; Nothing for
        ' the plot and buffers means no points are collected.
        CalcExitInternal(bLong, oDP, oIndicators, Nothing, lEntryRec, nStop, fEntryValue, bCloseThruStop, _
         anLongAdvisor, anShortAdvisor, afBands, Nothing, Nothing, tExitInfo)
    End Sub

    ''' <summary>
    ''' Draws the profit-target line for each trade that oSignals reports, reusing one set of bands
    ''' and one pair of point buffers across trades.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                               ByVal oPlot As CSystemPlotBase, _
                               ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim afVWAPBands() As Single = Nothing
        Dim afBands(6)() As Single
        Dim anVWAPPlotRecs() As Integer
        Dim afVWAPPlotVals() As Single
        Dim anRecsForPlot() As Integer
        Dim lEntryRec, lExitRec, n, lNextRec As Integer
        Dim fEntryValue As Single
        Dim bLong, bValid As Boolean
        Dim tExitInfo As INSStops.TypeExitInfo

        ' Nothing to plot
        If oDP.NumRec <= 0 Then Exit Sub

        ' Avoid Empty Input On PowerUserStops. VWAP Library: Use Unit=Percent for real-time results.
        If mafParamValue(7) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitPercent Then Exit Sub

        If Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, _
            mafParamValue(0) + 1, _
             mafParamValue(1), mafParamValue(2), _
             mafParamValue(4), mafParamValue(5), _
             oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), _
              afBands(0), afBands(1), afBands(2), afBands(3), afBands(4), afBands(5), afBands(6), _
             anRecsForPlot) Then Exit Sub
        ' Allocate space
        ReDim afVWAPPlotVals(oDP.NumRec - 1)
        ' There is one slot per bar, enough for any single walk; CalcExitInternal restarts its
        ' fill count at zero on each call.
        ReDim anVWAPPlotRecs(oDP.NumRec - 1)
        ' Retrieve each trade and plot stops
        bValid = oSignals.GetNextTrade(0, lEntryRec, lExitRec, lNextRec, n, fEntryValue, bLong)
        Do While bValid And lEntryRec > 0
            ' Parentheses pass a copy of tExitInfo, so the ByRef results are dropped; the walk
            ' ends at the trade's own exit record and tests highs and lows, not closes.
            CalcExitInternal(bLong, oDP, oIndicators, oPlot, lEntryRec, _
             lExitRec, fEntryValue, False, anLongAdvisor, _
             anShortAdvisor, afBands, anVWAPPlotRecs, afVWAPPlotVals, (tExitInfo))
            bValid = oSignals.GetNextTrade(lNextRec, lEntryRec, lExitRec, lNextRec, n, fEntryValue, bLong)
        Loop
    End Sub

    ''' <summary>
    ''' Steps from lEntryRec to nEndRec inclusive, storing each bar's target as the current and next
    ''' profit level and stopping at the first bar whose price reaches it; with oPlot set, the
    ''' levels walked so far are drawn as one polyline.
    ''' </summary>
    Private Sub CalcExitInternal(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, _
                                  ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
                                  ByVal lEntryRec As Integer, ByVal nEndRec As Integer, ByVal fEntryValue As Single, _
                                  ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, _
                                  ByVal anShortAdvisor() As Short, _
                                  ByVal afBands()() As Single, _
                                  ByVal anRecsForPlot() As Integer, _
                                  ByVal afValsForPlot() As Single, _
                                  ByRef tExitInfo As INSStops.TypeExitInfo)

        Dim afStopBand() As Single = Nothing
        Dim m, nStartRec As Integer
        Dim afHighs(), afLows() As Single
        Dim nBandToUse As Integer

        ' Resolve bands to use
        nBandToUse = CInt(mafParamValue(3))
        ' Use Band 0 reads the VWAP slot for both directions.
        If nBandToUse = 0 Then
            ' 0 - VWAP
            afStopBand = afBands(3)
        Else
            ' Select an 1**, 2**, or 3** band according to nBandToUse value.
            If Not GetVWAPBand(bLong, lEntryRec, oDP, afBands, nBandToUse, afStopBand) Then
                ' A missing band ends the trade on its entry bar with a fixed-profit exit.
                tExitInfo.nExitBar = lEntryRec
                tExitInfo.nSigExit = enuStops.enuStopFixedProfit
                Exit Sub
            End If
        End If

        ' Init next profit level to current level and stop as active
        tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel
        tExitInfo.bActive = True

        ' With bCloseThruStop, the close is used for both tests, so an intrabar touch that closes
        ' back across the level does not exit.
        If bCloseThruStop Then
            ' Final exit uses stop value as bounds
            afHighs = oDP.ArrClose() : afLows = oDP.ArrClose()
        Else
            ' Exits require stop raising
            afHighs = oDP.ArrHigh() : afLows = oDP.ArrLow()
        End If

        ' A long exits when the high reaches the level; for example, a level of 104.80 and a high
        ' of 104.85 exit on that bar.
        If bLong Then

            ' Calc stop locally and globally
            For nStartRec = lEntryRec To nEndRec
                ' Save current value & plot it
                tExitInfo.fCurrentProfitLevel = GetStop(oDP, bLong, nStartRec, afStopBand, _
                 mafParamValue)
                ' m counts the stored points and is the length passed to PlotPricePolyLine.
                If Not (oPlot Is Nothing) Then
                    anRecsForPlot(m) = nStartRec
                    afValsForPlot(m) = tExitInfo.fCurrentProfitLevel
                    m += 1
                End If

                ' Init next profit level to current level and stop as active
                tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel
                tExitInfo.bActive = True

                ' Get VWAP profit target
                If afHighs(nStartRec) >= tExitInfo.fCurrentProfitLevel Then
                    ' Stop price thru - plot and exit # bars from entry
                    If Not (oPlot Is Nothing) Then _
                        oPlot.PlotPricePolyLine(anRecsForPlot, _
                         afValsForPlot, m, manLineColor(0), manLineStyle(0), manLineWidth(0))
                    ' nExitBar receives the bar index of the touch, not a count of bars from
                    ' entry.
                    tExitInfo.nExitBar = nStartRec
                    tExitInfo.nSigExit = enuStops.enuStopFixedProfit
                    m = 0
                    Exit Sub
                End If
            Next
        Else

            ' Calc stop locally and globally
            For nStartRec = lEntryRec To nEndRec
                ' Save current value & plot it
                tExitInfo.fCurrentProfitLevel = GetStop(oDP, bLong, nStartRec, afStopBand, _
                 mafParamValue)
                If Not (oPlot Is Nothing) Then
                    anRecsForPlot(m) = nStartRec
                    afValsForPlot(m) = tExitInfo.fCurrentProfitLevel
                    m += 1
                End If

                ' Init next profit level to current level and stop as active
                tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel
                tExitInfo.bActive = True

                ' Get VWAP profit target
                If afLows(nStartRec) <= tExitInfo.fCurrentProfitLevel Then
                    ' Stop price thru - plot and exit # bars from entry
                    If Not (oPlot Is Nothing) Then _
                        oPlot.PlotPricePolyLine(anRecsForPlot, _
                         afValsForPlot, m, manLineColor(0), manLineStyle(0), manLineWidth(0))
                    ' Shorts mirror the long case: a low at or below the level ends the walk on
                    ' that bar.
                    tExitInfo.nExitBar = nStartRec
                    tExitInfo.nSigExit = enuStops.enuStopFixedProfit
                    m = 0
                    Exit Sub
                End If
            Next

        End If

        ' Target not reached by the exit bar - plot the levels collected so far
        If Not (oPlot Is Nothing) AndAlso m > 0 Then _
            oPlot.PlotPricePolyLine(anRecsForPlot, _
             afValsForPlot, m, manLineColor(0), manLineStyle(0), manLineWidth(0))

    End Sub
	
    ''' <summary>
    ''' Pip, percent, points and ATR units get the summary; any other unit fails a debug assertion
    ''' but still gets the same text.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Select Case mnUnit
                Case enuPriceUnit.enuPriceUnitPip, enuPriceUnit.enuPriceUnitPercent, enuPriceUnit.enuPriceUnitPoints, enuPriceUnit.enuPriceUnitATR
                    Summary = SUMMARY_BASE
                Case Else
                    Debug.Assert(False, "")
                    Summary = SUMMARY_BASE
            End Select
        End Get
	End Property
#End Region

#Region " Helpers "
	''' <summary>
	''' Reads the chosen band at the tested bar and applies Cushion (parameter 6) and ATR Period
	''' (parameter 7) through CalcStop.
	''' </summary>
	Private Function GetStop(ByVal oDp As CNSDPBase, ByVal bLong As Boolean, _
	 ByVal nEntryRec As Integer, ByVal afVWAPBand() As Single, ByVal afParams() As Single) As Single

		Dim fLevel As Single = afVWAPBand(nEntryRec)

		Return CalcStop(oDp, bLong, fLevel, CInt(afParams(7)), afParams(6), nEntryRec)
	End Function

	''' <summary>
	''' A long subtracts the cushion from the band level and a short adds it, then the result is
	''' rounded with the tick size. For example, band 105.00, ATR 2.0 and Cushion 0.1 give 104.80
	''' long or 105.20 short before rounding.
	''' </summary>
	Private Function CalcStop(ByVal oDp As CNSDPBase, ByVal bLong As Boolean, _
	 ByVal fVWAPBandLevel As Single, ByVal nATRPeriod As Integer, ByVal fCushionSize As Single, _
	 ByVal nEntryRec As Integer) As Single

		Dim fCushion, fATR As Single

		' ATR is taken at the bar before the one being tested.
		fATR = oDp.ATREx(nEntryRec - 1, nATRPeriod)
		' Only a finite, positive ATR is used; otherwise the cushion is 1% of the band level, for
		' example 1.05 for 105.00.
		If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
			fCushion = fATR * fCushionSize
		Else
			' Fallback
			fCushion = fVWAPBandLevel * 0.01F
        End If

        Return RoundLevel(fVWAPBandLevel + CSng(IIf(bLong, -fCushion, fCushion)), oDp.TickSize)
    End Function

    ' True if band available
    Private Function GetVWAPBand(ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal oDP As CNSDPBase, _
                                ByVal afBands()() As Single, _
                               ByVal nBandToUse As Integer, ByRef afStopBand() As Single) As Boolean

        ' A long takes the slot nBandToUse above 3 and a short the slot the same distance below,
        ' so Use Band 2 gives slot 5 long and slot 1 short.
        If bLong Then
            afStopBand = afBands(3 + nBandToUse)
        Else
            afStopBand = afBands(3 - nBandToUse)
        End If

        ' False when the band calculation left that slot as Nothing.
        Return ((Not afStopBand Is Nothing))
    End Function

#End Region
End Class
