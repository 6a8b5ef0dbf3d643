' Provides an oscillator-type indicator that runs the same WT pivot tracker as the HLLH system but
' records swing direction instead of patterns. Whenever the tracker reports a valid state,
' bPivotBars writes -1 or 1; otherwise it carries the previous value forward, which gives a step
' line. Plot draws that line between fixed max and min bands, along with the pivot price lines
' that bPivotBars draws. GetEntryFilterData returns the same array as both the long and the short
' filter data.
Imports System.Drawing
Imports EldeLin
Public Class CWTZigZag
	Inherits CIndicatorBase

	Public Sub New()
		Dim sDescription As String = "Detects Higher Low and Lower High Patterns"
		Dim sPlotDesc() As String = {"Pivots","Indicator"}
		Dim arrLineColors() As Color = {Color.FromArgb(255, 128, 64, 64), Color.Blue}
		Dim arrLineStyles() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid}
		Dim arrLineWidths() As Int16 = {1, 1}

		'Now create parameters
		Dim sParamDesc() As String = _
		  {"Sensitivity", "ATR Periods"}

		' InitializeParameters below is called with a count of 2, matching the two names in
		' sParamDesc.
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
		' Matches the False that GetEntryFilterData reports through bSeperateArrays.
		SeparateArrays = False
		InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)

		' Shares library ID 218 with the HLLH system and CSystemsLib.
		InitializeDescription(218, "WaveTrader ZigZag", "WT_ZZ", sDescription)
		InitializeDisplaySettings(2, sPlotDesc, arrLineColors, arrLineStyles, arrLineWidths)
		InitializeParameters(2, sParamDesc, arrParamType, arrParamDefault)
		InitializeParameterDisplaySettings(arrMin, arrMax, bStopStep)
		InitializeOptimization(arrOptMin, arrOptMax, arrStep, bOptimize)

	End Sub
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' Requires sensitivity above 0 and ATR periods above 1. With ATR periods of 2, the pivot
		' loop starts at bar 5.
		If Me.ParameterValue(0) > 0 And Me.ParameterValue(1) > 1 Then Return True
		sErrorDescription = "Parameter Error."
		Return False
	End Function

	#Region "Trading Signals"
		Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
		 ByVal oIndicators As CIndicatorLibBase, _
		 ByVal oPlot As CSystemPlotExBase, _
		 ByVal oSignals As CVoteLineBase)
			Dim fMax As Single
			Dim fMin As Single
			Dim j As Int32
			Dim arrPivotHH() As Single
			Dim arrPivotLL() As Single
			Dim arrPivotHL() As Single
			Dim arrHLDist() As Single
			Dim arrLHDist() As Single
			Dim arrMaxLine() As Single
			Dim arrMinLine() As Single
			Dim arrPrices() As Single

			'****************************************************
			'Plot Pivots

			ReDim arrPivotHH(0 To oDP.NumRec - 1)
			ReDim arrPivotLL(0 To oDP.NumRec - 1)
			ReDim arrPivotHL(0 To oDP.NumRec - 1)
			ReDim arrHLDist(0 To oDP.NumRec - 1)
			ReDim arrLHDist(0 To oDP.NumRec - 1)
			ReDim arrMaxLine(0 To oDP.NumRec - 1)
			ReDim arrMinLine(0 To oDP.NumRec - 1)

			' bPivotBars writes only its third argument, so the distance and direction arrays stay
			' at zero.
			If bPivotBars(oDP, oIndicators, arrPivotHH, arrPivotHL, arrPivotLL, arrLHDist, arrHLDist, oPlot, True) = False Then Exit Sub

			' Array assignment copies the reference, so arrPrices is the same array as arrPivotHH.
			arrPrices = arrPivotHH

			' fMax and fMin start at 0, so the band always includes zero. With values of -1 and 1,
			' it spans -1 to 1.
			For j = 0 To oDP.NumRec - 1
				fMax = Math.Max(arrPrices(j), fMax)
				fMin = Math.Min(arrPrices(j), fMin)
			Next j

			'****************************************
			' Plot Indicator 
			'****************************************
			For j = 0 To oDP.NumRec - 1
				' Fills constant lines at the extremes, which are passed as the indicator's upper
				' and lower bounds.
				arrMaxLine(j) = fMax
				arrMinLine(j) = fMin

			Next j

			' Uses plot slot 1, the blue "Indicator" line; slot 0 is kept for the pivot lines.
			oPlot.PlotFullIndicator(0, oDP.NumRec - 1, arrPrices, ArrLineColor(1), ArrLineStyle(1), ArrLineWidth(1), arrMaxLine, arrMinLine)

		End Sub

		Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
			Dim arrHLDist() As Single
			Dim arrHL() As Single
			Dim arrLHDist() As Single
			Dim arrLH() As Single

			ReDim arrHLDist(0 To oDP.NumRec - 1)
			ReDim arrHL(0 To oDP.NumRec - 1)
			ReDim arrLHDist(0 To oDP.NumRec - 1)
			ReDim arrLH(0 To oDP.NumRec - 1)
			' Sized from the ArrClose length, while bPivotBars writes indexes up to NumRec - 1.
			ReDim afLongIndicator(0 To oDP.ArrClose.Length - 1)
			ReDim afShortIndicator(0 To oDP.ArrClose.Length - 1)

			' The argument order differs from Plot, but only the third argument is written, so
			' afLongIndicator alone receives data. On failure, Exit Function returns the default
			' False.
			If bPivotBars(oDP, oIndicators, afLongIndicator, arrHL, arrHLDist, arrLH, arrLHDist, Nothing, False) = False Then Exit Function
			' Both ByRef outputs now refer to the same array.
			afShortIndicator = afLongIndicator
			bSeperateArrays = False
			Return True
		End Function

		Private Function bPivotBars(ByRef oDP As EldeLin.CNSDPBase, _
									ByVal oIndicators As EldeLin.CIndicatorLibBase, _
									ByRef afLongIndicator() As Single, _
									ByRef afShortIndicator() As Single, _
									ByRef afDirection() As Single, _
									ByRef afLongDist() As Single, _
									ByRef afShortDist() As Single, _
									ByRef oPlot As CSystemPlotExBase, _
									ByVal bPlot As Boolean) As Boolean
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

			ReDim abSwingLHPivotBar(0 To LOWHIGH_LOOKBACK)
			ReDim abSwingHLPivotBar(0 To LOWHIGH_LOOKBACK)
			ReDim arrATR(0 To oDP.NumRec - 1)
			ReDim afSwingHigh(0 To LOWHIGH_LOOKBACK)
			ReDim afSwingLow(0 To LOWHIGH_LOOKBACK)

			' The start bar is twice the ATR period plus one. The default of 14 gives 29, and 29
			' or fewer records return False.
			nStartRec = (2 * CInt(Me.ParameterValue(1)) + 1)

			If nStartRec >= oDP.NumRec Then Return False

			arrHigh = oDP.ArrHigh
			arrLow = oDP.ArrLow
			arrClose = oDP.ArrClose
			If oIndicators.indWildersVolatility(0, oDP.NumRec, arrHigh, arrLow, arrClose, Me.ParameterValue(1), arrATR) = False Then Return False

			'********************************************
			'Initialize situation
			oIndicators.indInitializeWTPivots(arrHigh, arrLow, arrClose, nMaxHighStart, fMaxSwingHigh, nMinLowStart, abSwingLHPivotBar, afSwingLow, abSwingHLPivotBar, afSwingHigh, bValid, LOWHIGH_LOOKBACK, nStartRec)


			'*********************************************
			' Now iterate through and fill data
			For j = nStartRec To oDP.NumRec - 1
				' Swing state is updated in place and carries over to the next bar, so bars must
				' be processed in order.
				oIndicators.indWTPivots(arrHigh(j), arrLow(j), arrClose(j), arrClose, j, nMaxHighStart, fMaxSwingHigh, nMinLowStart, abSwingLHPivotBar, afSwingLow, abSwingHLPivotBar, afSwingHigh, fZigZagPct, bValid, arrATR)

				If bValid = True Then

					If bPlot = True Then
						oPlot.PlotPriceLine(abSwingHLPivotBar(0), afSwingHigh(0), abSwingLHPivotBar(0), afSwingLow(0), ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
					End If
					' The sign is the inverse of nMaxHighStart. Any other value leaves the bar at
					' the zero from ReDim, and bValid is cleared after a write.
					If nMaxHighStart = 1 Then
						afLongIndicator(j) = -1
						bValid = False
					ElseIf nMaxHighStart = -1
						afLongIndicator(j) = 1
						bValid = False
					End If
				Else
					' With no valid state, the previous bar's value is carried forward. Here j - 1
					' is at least nStartRec - 1, so the index stays in range, and a first bar with
					' no valid state copies zero.
					afLongIndicator(j) = afLongIndicator(j - 1)
				End If
			Next j
			Return True
		End Function
	#End Region

End Class
