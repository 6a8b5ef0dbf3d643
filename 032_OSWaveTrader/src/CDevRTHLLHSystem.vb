' Builds a pattern-class trading system that marks higher-low and lower-high swing pivots and
' turns them into long and short signals. The constructor registers the description, one plot line
' and five parameters. CreatePlot and CreateSignals each allocate a per-bar array and call
' bPivotBars, which runs the indicator library's WT pivot tracker bar by bar and writes +1, -1 or
' 0 into that array. The callers then add a long signal for each positive bar and a short signal
' for each negative bar from bar 100 onward. Parameter indexes 0 to 4 are shared by the
' constructor, ValidParameters and bPivotBars, so their order must stay in step.
Imports System.Drawing
Imports EldeLin

Public Class CDevRTHLLHSystem
	Inherits CSystemBase

	Public Sub New()
		Dim sDescription As String = "Detects Higher Low and Lower High Patterns"
		Dim sPlotDesc() As String = {"Pivots"}
		Dim arrLineColors() As Color = {Color.FromArgb(255, 128, 64, 64)}
		Dim arrLineStyles() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid}
		Dim arrLineWidths() As Int16 = {1}

		'Now create parameters
		Dim sParamDesc() As String = _
		  {"Sensitivity", "ATR Periods", "Anchor", "Lookback", "Minimum Hump"}

		' The parameter arrays below are parallel: entry i of the type, default, min, max and step
		' arrays all describe parameter i, which is later read as ParameterValue(i).
		Dim arrParamType() As EldeLin.enuParamType = _
		  {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}

		Dim arrParamDefault() As Single = _
		  {1, 14, 0, 100, 1}

		'Now assign display settings

		Dim arrMin() As Single = {0, 1, 0, 1, 0}
		Dim arrMax() As Single = {5, 500, 1, 500, 10}
		Dim arrOptMin() As Single = {0, 1, 0, 1, 0}
		Dim arrOptMax() As Single = {5, 500, 1, 500, 10}
		Dim arrStep() As Single = {1, 1, 1, 1, 1}
		Dim bOptimize() As Boolean = {False, False, False, False, False}

		Dim bStopStep() As Boolean = {False, False, False, False, False}

		InitializeSystem(enuSystemClass.enuSystemClassPattern)


		' 218 is the same ID that CSystemsLib.LibraryID returns.
		InitializeDescription(218, "WaveTrader RT HLLH", "WT-RT-HLLH", sDescription)
		InitializeDisplaySettings(1, sPlotDesc, arrLineColors, arrLineStyles, arrLineWidths)
		InitializeParameters(5, sParamDesc, arrParamType, arrParamDefault)
		InitializeParameterDisplaySettings(arrMin, arrMax, bStopStep)
		InitializeOptimization(arrOptMin, arrOptMax, arrStep, bOptimize)


	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' Requires sensitivity above 0, ATR periods above 1 and lookback above 0. Anchor and
		' minimum hump are not checked, so a hump of 0 passes.
		If Me.ParameterValue(0) > 0 And Me.ParameterValue(1) > 1 And Me.ParameterValue(3) > 0 Then Return True
		sErrorDescription = "Parameter Error."
		Return False
	End Function

	#Region "Trading Signals"

	Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase,   ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
		Dim j As Integer
		Dim arrPivotHL() As Single
		Const BACK_TEST As Int16 = 100

		'****************************************************
		'Plot Pivots

		ReDim arrPivotHL(0 To oDP.NumRec - 1)

		' Anchor is passed as True for any nonzero value. If bPivotBars returns False because
		' there are too few bars or no ATR, no signals are added.
		If Me.bPivotBars(oDP, oIndicators, arrPivotHL, Me.ParameterValue(2) <> 0, Me.ParameterValue(4), Me.ParameterValue(3), True, oPlot) = False Then Exit Sub

		' Math.Max(0, 100) is always 100, so the first 100 bars never produce signals, even where
		' pivots were marked.
		For j = Math.Max(0, BACK_TEST) To oDP.NumRec - 1
			If arrPivotHL(j) > 0 Then oSignals.AddSignal(enuSignals.enuSignalsLong, j)
			If arrPivotHL(j) < 0 Then oSignals.AddSignal(enuSignals.enuSignalsShort, j)
		Next j

	End Sub

	Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
		Dim j As Integer
		'Now create and handle signals

		Dim arrPivotHL() As Single
		Const BACK_TEST As Int16 = 100

		'****************************************************
		'Plot Pivots

		ReDim arrPivotHL(0 To oDP.NumRec - 1)

		If Me.bPivotBars(oDP, oIndicators, arrPivotHL, Me.ParameterValue(2) <> 0, Me.ParameterValue(4), Me.ParameterValue(3), False, Nothing) = False Then Exit Sub

		' Starts at the later of nStartRec and bar 100 and runs to the last record, and the range
		' test keeps only bars up to nEndRec. For example, nStartRec 50 and nEndRec 300 add
		' signals only on bars 100 to 300.
		For j = Math.Max(nStartRec, BACK_TEST) To oDP.NumRec - 1
			If arrPivotHL(j) > 0 And j >= nStartRec And j <= nEndRec Then oSignals.AddSignal(enuSignals.enuSignalsLong, j)
			If arrPivotHL(j) < 0 And j >= nStartRec And j <= nEndRec Then oSignals.AddSignal(enuSignals.enuSignalsShort, j)
		Next j

	End Sub
	#End Region

	#Region "General Entry Functions"
	'*******************************************
	' New Pivot Bar Routine with voting
	'*******************************************
	Private Function bPivotBars(ByRef oDP As EldeLin.CNSDPBase, _
		  ByVal oIndicators As EldeLin.CIndicatorLibBase, _
		  ByRef afLongIndicator() As Single, _
		  ByVal bAnchor As Boolean, _
		  ByVal fHump As Single, ByVal nLookback As Int32, ByVal bPlot As Boolean, _
		  ByRef oPlot As CSystemPlotBase) As Boolean
		' Sizes each swing array to indexes 0 through 3.
		Const LOWHIGH_LOOKBACK As Int16 = 3 ' number of lookbacks when starting new swing

		Dim arrATR() As Single
		Dim arrHigh() As Single
		Dim arrLow() As Single
		Dim arrClose() As Single
		Dim afSwingHigh() As Single
		Dim afSwingLow() As Single
		Dim abSwingHLPivotBar() As Int32
		Dim abSwingLHPivotBar() As Int32
		Dim bValid As Boolean
		Dim j As Int32
		Dim nStartRec As Int32
		Dim fMaxSwingHigh As Single
		Dim nMaxHighStart As Int32
		Dim nMinLowStart As Int32

		Dim fZigZagPct As Single = Me.ParameterValue(0)
		Dim nATRPeriods As Int32 = Me.ParameterValue(1)

		ReDim abSwingLHPivotBar(0 To LOWHIGH_LOOKBACK)
		ReDim abSwingHLPivotBar(0 To LOWHIGH_LOOKBACK)
		ReDim arrATR(0 To oDP.NumRec - 1)
		ReDim afSwingHigh(0 To LOWHIGH_LOOKBACK)
		ReDim afSwingLow(0 To LOWHIGH_LOOKBACK)

		' Pivot processing starts at bar 21 whatever the ATR period is, so 21 or fewer records
		' return False.
		nStartRec = 21
		If nStartRec >= oDP.NumRec Then Return False

		arrHigh = oDP.ArrHigh
		arrLow = oDP.ArrLow
		arrClose = oDP.ArrClose
		' The per-bar ATR feeds both the pivot tracker and the hump test below.
		If oIndicators.indWildersVolatility(0, oDP.NumRec, arrHigh, arrLow, arrClose, nATRPeriods, arrATR) = False Then Return False

		'********************************************
		'Initialize situation
		oIndicators.indInitializeWTPivots(arrHigh, arrLow, arrClose, nMaxHighStart, fMaxSwingHigh, nMinLowStart, abSwingLHPivotBar, afSwingLow, abSwingHLPivotBar, afSwingHigh, bValid, LOWHIGH_LOOKBACK, nStartRec)


		'*********************************************
		' Now iterate through and fill data
		For j = nStartRec To oDP.NumRec - 1
			' The tracker updates the swing arrays, pivot bar indexes, nMaxHighStart and bValid in
			' place. State carries from bar to bar, so the loop must run in bar order.
			oIndicators.indWTPivots(arrHigh(j), arrLow(j), arrClose(j), arrClose, j, nMaxHighStart, fMaxSwingHigh, nMinLowStart, abSwingLHPivotBar, afSwingLow, abSwingHLPivotBar, afSwingHigh, fZigZagPct, bValid, arrATR)

			' Only bars where the tracker reports a valid state are written. All other bars keep
			' the zero from the caller's ReDim.
			If bValid = True Then
				' Draws a price line from the HL pivot bar at swing high 0 to the LH pivot bar at
				' swing low 0.
				If bPlot = True Then oPlot.PlotPriceLine(abSwingHLPivotBar(0), afSwingHigh(0), abSwingLHPivotBar(0), afSwingLow(0), Me.ArrLineColor(0), Me.ArrLineStyle(0), Me.ArrLineWidth(0))

				' Tests for a higher low, and every condition below must hold. Swing low 0 must be
				' above swing low 1, and with Anchor on, swing low 1 must also be below swing low
				' 2. The pivot must lie inside the lookback: at j 250 with lookback 100 it must be
				' bar 151 or later. The swing range must exceed hump times ATR: ATR 2 with hump
				' 1.5 needs more than 3. The pivot must also fall on the same calendar date as the
				' current bar.
				If nMaxHighStart = 1 AndAlso afSwingLow(0) > afSwingLow(1) AndAlso (bAnchor = False OrElse afSwingLow(1) < afSwingLow(2)) _
					 AndAlso abSwingLHPivotBar(1) > j - nLookback _
					 AndAlso (afSwingHigh(0) - afSwingLow(0)) > fHump * arrATR(j) _
					 AndAlso oDP.ArrDate(abSwingLHPivotBar(1)).Date = oDP.ArrDate(j).Date Then ' we have a HL
					afLongIndicator(j) = 1
					' Clears bValid after a signal. The flag is fed back into indWTPivots on the
					' next bar.
					bValid = False
				ElseIf nMaxHighStart = -1 AndAlso afSwingHigh(0) < afSwingHigh(1) AndAlso (bAnchor = False OrElse afSwingHigh(1) > afSwingHigh(2)) _
						AndAlso abSwingHLPivotBar(1) > j - nLookback _
						AndAlso (afSwingHigh(0) - afSwingLow(0)) > fHump * arrATR(j) _
						AndAlso oDP.ArrDate(abSwingHLPivotBar(1)).Date = oDP.ArrDate(j).Date Then
					afLongIndicator(j) = -1
					bValid = False
				Else
					afLongIndicator(j) = 0
				End If
			End If
		Next j
		' Returns True even when no pattern was found.
		Return True
	End Function
#End Region

End Class
