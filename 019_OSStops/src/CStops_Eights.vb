Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

''' <summary>
''' Rule of Eights trailing stop. The stop starts one band below (long) or above (short) the entry
''' value. Each time a bar clears the next band boundary, the stop and the boundary both move one
''' band further. Parameter 0 is the band width, 1 the ATR period, 2 the maximum trade length in
''' bars (0 or less means no cap), and 3 the user adjustment added to every level.
''' </summary>
Public Class CStops_Eights
	' Inherits and extends the CStopBase Class

	Inherits EldeLin.CStopBase

    Public Sub New()
        MyBase.InitializeStop(False, True, enuPriceUnit.enuPriceUnitATR, True, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Eights Stop", "R8", "Exits when price leaves a band around the entry price.")
        MyBase.InitializeDisplaySettings(2, New String() {"Stop Level", "Band"}, New System.Drawing.Color() {System.Drawing.Color.Red, System.Drawing.Color.DarkGray}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot}, New Short() {1, 1})
        MyBase.InitializeParameters(4, New String() {"Band Width", "ATR Periods", "Max Bars", "Adjustment"}, New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, New Single() {1, 14, 0, 0})
    End Sub

#Region "Instance Variables"
#End Region

	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim sMessage As String = String.Empty
			Try
				' Get a summary of the stop
				Select Case mnUnit
					Case EldeLin.enuPriceUnit.enuPriceUnitATR
						Return "Rule of Eights exit with bands of " & mafParamValue(0).ToString & " ATR."
					Case EldeLin.enuPriceUnit.enuPriceUnitPercent
						Return "Rule of Eights exit with bands of " & mafParamValue(0).ToString & " percent."
					Case EldeLin.enuPriceUnit.enuPriceUnitPoints
						Return "Rule of Eights exit with bands of " & mafParamValue(0).ToString & " points."
					Case EldeLin.enuPriceUnit.enuPriceUnitPip
						Return "Rule of Eights exit with bands of " & mafParamValue(0).ToString & " PIPs."
					Case Else
						Debug.Assert(False, "")
						Return "Rule of Eights exit with bands of " & mafParamValue(0).ToString & "."
				End Select
			Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
				EldeLin.modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMessage, False)
			End Try
		End Get
	End Property

	Public Overrides Sub CalculateExit(
	ByVal bLong As Boolean,
	ByVal oDP As EldeLin.CNSDPBase,
	ByVal oIndicators As EldeLin.CIndicatorLibBase,
	ByVal lEntryRec As Integer,
	ByVal fEntryValue As Single,
	ByVal bCloseThruStop As Boolean,
	ByVal anLongAdvisor() As Short,
	ByVal anShortAdvisor() As Short,
	ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
		Dim sMessage As String = String.Empty
		Try
		Dim fStop As Single
		Dim fPriceHigh() As Single
		Dim fPriceLow() As Single
		Dim fExtremeHigh() As Single
		Dim fExtremeLow() As Single
		Dim fBandBoundary As Single
		Dim lRecNum As Integer
		Dim lExitRec As Integer

		' Several entry options and the ATR lookup read bar lEntryRec - 1, so the entry must not
		' be the first bar.
		If lEntryRec <= 0 Then Exit Sub
		' Exit if invalid ATR period
		If (mafParamValue(1) <= 0) And (mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR) Then Exit Sub

		Select Case mnEntryCalcOption
			Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
				fEntryValue = oDP.Open(lEntryRec)
			Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
				' The current call to CalculateExit has the correct entry value
			Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
				' The entry value is the low (long) or high (short) of the previous bar
				If bLong Then
					fEntryValue = oDP.Low(lEntryRec - 1)
				Else
					fEntryValue = oDP.High(lEntryRec - 1)
				End If
			Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
				' The value of fEntryValue needs to be the close of the previous bar
				fEntryValue = oDP.Close(lEntryRec - 1)
			Case Else
				Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
		End Select

		fStop = GetStop(oDP, oIndicators, lEntryRec, fEntryValue)
		' A zero or negative band would leave the stepping loops with nothing to advance them, and
		' the ratio checks divide by fStop. In that case no exit is set.
		If fStop <= 0 Then Exit Sub
		tExitInfo.bActive = False  'Reset
		' For a long entry at 100 with a band of 2 and adjust 0, the stop starts at 98
		' (tick-rounded) and the first boundary is 102. The adjust is added on both sides, so a
		' positive adjust raises the stop and the boundary for shorts as well.
		tExitInfo.fCurrentLossLevel = RoundLevel(fEntryValue + CSng(IIf(bLong, -fStop, fStop)) + mafParamValue(3), oDP.TickSize)
		tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
		fBandBoundary = fEntryValue + CSng(IIf(bLong, fStop, -fStop)) + mafParamValue(3)

		' With a cap of 10 bars, an entry at bar 50 and an incoming nExitBar of 80, the search
		' stops at bar 60. nExitBar is both the upper search limit on input and the exit bar on
		' output.
		If mafParamValue(2) > 0 Then
			If (lEntryRec + mafParamValue(2)) < tExitInfo.nExitBar Then
				lExitRec = CInt(lEntryRec + mafParamValue(2))
			Else
				lExitRec = tExitInfo.nExitBar
			End If
		Else
			lExitRec = tExitInfo.nExitBar
		End If

		'Select Close or intraday stop
		If bCloseThruStop Then
			fExtremeHigh = oDP.ArrClose()
			fExtremeLow = oDP.ArrClose()
		Else
			fExtremeHigh = oDP.ArrHigh()
			fExtremeLow = oDP.ArrLow()
		End If

		'Select where to check for fall below Trailing Stop
		If mbUseClosePrice Then
			fPriceHigh = oDP.ArrClose()
			fPriceLow = oDP.ArrClose()
		Else
			fPriceHigh = oDP.ArrHigh()
			fPriceLow = oDP.ArrLow()
		End If

		If bLong Then
			For lRecNum = lEntryRec To lExitRec
				' A level raised on bar N is tested only from bar N+1, so the bar that steps the
				' stop cannot also be stopped out at the new level.
				tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
				' bActive stays False until a bar first clears a band. Until then, the initial
				' stop is never tested as an exit.
				If tExitInfo.bActive = True And fExtremeLow(lRecNum) <= tExitInfo.fCurrentLossLevel Then
					tExitInfo.nExitBar = lRecNum
					tExitInfo.nSigExit = EldeLin.enuStops.enuStopEights
					Exit Sub
				End If
				If fPriceLow(lRecNum) > fBandBoundary Then
					' These checks leave without setting an exit rather than step through more
					' than 100 bands in one bar, or work with a boundary over 10000 bands from
					' zero.
					If ((fPriceLow(lRecNum) - fBandBoundary) / fStop) > 100.0 Then Exit Sub
					If (Math.Abs(fBandBoundary / fStop) > 10000.0) Then Exit Sub  'Error Check
					' Continuing the example, a bar with a low of 104.5 steps twice: the stop goes
					' to 100 and then 102, and the boundary goes to 104 and then 106.
					tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
					' Keep calculating the levels until price falls back within a band
					While fPriceLow(lRecNum) >= fBandBoundary
						tExitInfo.fNextLossLevel = RoundLevel(tExitInfo.fNextLossLevel + fStop, oDP.TickSize)
						fBandBoundary = fBandBoundary + fStop
					End While

					tExitInfo.bActive = True
					tExitInfo.nActiveBar = lRecNum
				End If
			Next
		Else
			For lRecNum = lEntryRec To lExitRec
				tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
				If tExitInfo.bActive = True And fExtremeHigh(lRecNum) >= tExitInfo.fCurrentLossLevel Then
					tExitInfo.nExitBar = lRecNum
					tExitInfo.nSigExit = EldeLin.enuStops.enuStopEights
					Exit Sub
				End If
				' This mirrors the long side. The whole bar (its high, or its close) must reach
				' the lower boundary before the stop steps down.
				If fPriceHigh(lRecNum) <= fBandBoundary Then
					If ((fBandBoundary - fPriceHigh(lRecNum)) / fStop) > 100.0 Then Exit Sub
					If (Math.Abs(fBandBoundary / fStop) > 10000.0) Then Exit Sub  'Error Check
					tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
					' Keep calculating the levels until price falls back within a band
					While fPriceHigh(lRecNum) <= fBandBoundary
						tExitInfo.fNextLossLevel = RoundLevel(tExitInfo.fNextLossLevel - fStop, oDP.TickSize)
						fBandBoundary = fBandBoundary - fStop
					End While

					tExitInfo.bActive = True
					tExitInfo.nActiveBar = lRecNum
				End If
			Next
		End If

		Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
			EldeLin.modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMessage, False)
		End Try
	End Sub

	Public Overrides Sub CalculateParam(
	ByVal fEntryValue As Single,
	ByRef fStopLevel As Single,
	oDP As EldeLin.CNSDPBase,
	oIndicators As EldeLin.CIndicatorLibBase,
	ByVal lEntryRec As Integer,
	ByVal lEndRec As Integer,
	ByVal bLong As Boolean)
		Dim sMessage As String = String.Empty
		Try

		Dim fPrice() As Single
		Dim fExtreme() As Single
		Dim fEntryPrice As Single
		Dim fStop As Single
		Dim fBandBoundary As Single

		' NOTE: STP value here is param value + adjust value (can be +/-)
		' fStopLevel is the pixel level of the stop at lEntryRec
		' Return value is put in mafParamValue(3) which is adjust value (+/-)

		' To compensate for "PlotPriceMultiLine" which is called later
		' must be careful not to over-compensate for esp. when the adjust
		' value is not 0, and when price moves beyond a "band"

		If lEntryRec <= 0 Then Exit Sub
		' Exit if invalid ATR period
		If (mafParamValue(1) <= 0) And (mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR) Then Exit Sub


		'----------------
		If mbUseClosePrice Then
			fPrice = oDP.ArrClose()
			fExtreme = oDP.ArrClose()
		Else
			fPrice = oDP.ArrHigh()
			fExtreme = oDP.ArrLow()
		End If

		Select Case mnEntryCalcOption
			Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
				fEntryValue = oDP.Open(lEntryRec)
			Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
				' The current call to CalculateExit has the correct entry value
			Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
				' The entry value is the low (long) or high (short) of the previous bar
				If bLong Then
					fEntryValue = oDP.Low(lEntryRec - 1)
				Else
					fEntryValue = oDP.High(lEntryRec - 1)
				End If
			Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
				' The value of fEntryValue needs to be the close of the previous bar
				fEntryValue = oDP.Close(lEntryRec - 1)
			Case Else
				Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
		End Select

		fStop = GetStop(oDP, oIndicators, lEntryRec, fEntryValue)
		If fStop <= 0 Then Exit Sub
		' This is the base stop with no adjustment and no tick rounding. The user's dragged level
		' is measured against it.
		fEntryPrice = CSng(IIf(bLong, fEntryValue - fStop, fEntryValue + fStop))

		' This first value of the adjust is kept if either guard below exits early.
		mafParamValue(3) = fStopLevel - fEntryPrice
		fBandBoundary = fEntryValue + CSng(IIf(bLong, fStop, -fStop)) + mafParamValue(3)

		If bLong Then
			' As in CalculateExit, longs test the low and shorts test the high, or the close for
			' both.
			If fExtreme(lEntryRec) > fBandBoundary Then
				If ((fExtreme(lEntryRec) - fBandBoundary) / fStop) > 100.0 Then Exit Sub
				If Math.Abs(fBandBoundary / fStop) > 10000.0 Then Exit Sub  'Error Check
				Do While fExtreme(lEntryRec) >= fBandBoundary
					fStopLevel = fStopLevel + fStop
					fBandBoundary = fBandBoundary + fStop
				Loop
			End If
		Else
			If fPrice(lEntryRec) <= fBandBoundary Then
				If ((fBandBoundary - fPrice(lEntryRec)) / fStop) > 100.0 Then Exit Sub
				If Math.Abs(fBandBoundary / fStop) > 10000.0 Then Exit Sub	'Error Check
				Do While fPrice(lEntryRec) <= fBandBoundary
					fStopLevel = fStopLevel - fStop
					fBandBoundary = fBandBoundary - fStop
				Loop
			End If
		End If

		' The adjust now includes every band the entry bar itself clears. fStopLevel is returned
		' moved by the same number of bands.
		mafParamValue(3) = fStopLevel - fEntryPrice

		Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
			EldeLin.modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMessage, False)
		End Try
	End Sub

	Private Function GetStop(oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, fEntryValue As Single) As Single
		Dim fThisATR As Single
		Dim fStop As Single

		If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
			' Static. The entry price and rmultiple don't change, they are set at entry.
			fThisATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
			' The range test rejects ATR values too large to be real prices. A missing ATR or a
			' non-positive multiplier falls back to 1% of the entry value, so an entry at 50 gives
			' a band of 0.5.
			If ((fThisATR > -1.0E+38) And (fThisATR < 1.0E+38) And (fThisATR > 0) And (mafParamValue(0) > 0.0)) Then
				fStop = mafParamValue(0) * fThisATR
			Else
				fStop = fEntryValue * 0.01!  '1%
			End If
		ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
			fStop = fEntryValue * (mafParamValue(0) / 100.0!)
		ElseIf (mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip) AndAlso (oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex) Then
			fStop = mafParamValue(0) * CSng(oDP.ProfitData.Pip)
		Else
			' assume mnUnit=POINTS
			fStop = mafParamValue(0)
		End If

		Return fStop
	End Function

	Public Overrides Sub Plot(
	oDP As EldeLin.CNSDPBase,
	oSignals As EldeLin.CSignalsBase,
	oIndicators As EldeLin.CIndicatorLibBase,
	oPlot As EldeLin.CSystemPlotBase,
	anLongAdvisor() As Short,
	anShortAdvisor() As Short)
		Dim sMessage As String = String.Empty
		Dim nNumCurves As Integer
		Dim afXValue()() As Single
		Dim afYValue()() As Single
		Dim anStyleIndex() As Short
		Dim anNumPoints() As Integer
		Try

		nNumCurves = GetPlotInfo(oDP, oSignals, oIndicators, anLongAdvisor, anShortAdvisor, afXValue, afYValue, anStyleIndex, anNumPoints)

		' The curve count returned by GetPlotInfo tells PlotPriceMultiLine how many of the built
		' curves to draw.
		Call PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afXValue, afYValue,
						anNumPoints, anStyleIndex, nNumCurves, manLineColor, manLineStyle, manLineWidth)

		Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
			EldeLin.modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMessage, False)
		End Try
	End Sub

	Public Overrides Function GetPlotInfo(
	oDP As EldeLin.CNSDPBase,
	oSignals As EldeLin.CSignalsBase,
	oIndicators As EldeLin.CIndicatorLibBase,
	ByVal anLongAdvisor() As Short,
	ByVal anShortAdvisor() As Short,
	ByRef afX()() As Single,
	ByRef afY()() As Single,
	ByRef anStyleIndex() As Short,
	ByRef anNumPoints() As Integer) As Integer
		Dim sMessage As String = String.Empty
		Dim fPrice() As Single
		Dim fExtreme() As Single
		Dim lEntryRec As Integer
		Dim fEntryValue As Single
		Dim fEntryPrice As Single
		Dim fStop As Single
		Dim fBandBoundary As Single
		Dim lRecNum As Integer
		Dim lExitRec As Integer
		Dim lNumRec As Integer
		Dim lSignal As Integer
		Dim lEntrySig As Integer = 0
		Dim bLong As Boolean
		Dim nCurveIndex As Integer
		Dim bLineBroken As Boolean
		Try

		lNumRec = oDP.NumRec - 1
		If lNumRec <= 0 Then Return 0
		' Exit if invalid ATR period
		If (mafParamValue(1) <= 0) And (mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR) Then Return 0

		'----------------
		If mbUseClosePrice Then
			fPrice = oDP.ArrClose()
			fExtreme = oDP.ArrClose()
		Else
			fPrice = oDP.ArrHigh()
			fExtreme = oDP.ArrLow()
		End If
		'----------------

		' Exits following a long entry 
		While oSignals.GetNextTrade(lEntrySig, lEntryRec, lExitRec, lEntrySig, lSignal, fEntryValue, bLong) And (lEntryRec > 0)

			Dim lStartLine As Integer
			Dim lEndLine As Integer
			Dim fLastStop As Single
			bLineBroken = False

			' If the max trade length constraint is greater than zero then it is "active"
			If mafParamValue(2) > 0 Then
				' A trade longer than the cap is drawn only up to the capped bar.
				If lExitRec > (lEntryRec + mafParamValue(2)) Then lExitRec = CInt(lEntryRec + mafParamValue(2))
			End If

			Select Case mnEntryCalcOption
				Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
					fEntryValue = oDP.Open(lEntryRec)
				Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
					' The current call to CalculateExit has the correct entry value
				Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
					' The entry value is the low (long) or high (short) of the previous bar
					If bLong Then
						fEntryValue = oDP.Low(lEntryRec - 1)
					Else
						fEntryValue = oDP.High(lEntryRec - 1)
					End If
				Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
					' The value of fEntryValue needs to be the close of the previous bar
					fEntryValue = oDP.Close(lEntryRec - 1)
				Case Else
					Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
			End Select

			fStop = GetStop(oDP, oIndicators, lEntryRec, fEntryValue)
			' If any trade has a non-positive band, the whole plot returns zero curves, including
			' curves already built for earlier trades.
			If fStop <= 0 Then Return 0
			fEntryPrice = RoundLevel(fEntryValue + CSng(IIf(bLong, -fStop, fStop)) + mafParamValue(3), oDP.TickSize)
			fBandBoundary = fEntryValue + CSng(IIf(bLong, fStop, -fStop)) + mafParamValue(3)

			' Keep track of the current curve
			lStartLine = lEntryRec
			bLineBroken = False
			' As in CalculateExit, a long bar must clear the boundary to count as a crossing,
			' and the new level is drawn from the crossing bar itself.
			For lRecNum = lEntryRec To lExitRec
				If (bLong And fExtreme(lRecNum) > fBandBoundary) Or (Not bLong And fPrice(lRecNum) <= fBandBoundary) Then
					' Finish last curve and start a new one
					lEndLine = lRecNum
					fLastStop = fEntryPrice
					If ((fExtreme(lRecNum) - fBandBoundary) / fStop) > 100.0 Then Return 0
					If (Math.Abs(fBandBoundary / fStop) > 10000.0) Then Return 0  'Error check
					' Keep calculating the levels until price falls back within a band
					While ((bLong And fExtreme(lRecNum) >= fBandBoundary) Or (Not bLong And fPrice(lRecNum) <= fBandBoundary)) And fStop > 0
						fEntryPrice = RoundLevel(fEntryPrice + CSng(IIf(bLong, fStop, -fStop)), oDP.TickSize)
						fBandBoundary = fBandBoundary + CSng(IIf(bLong, fStop, -fStop))
					End While
					' Only the first horizontal segment of a trade gets style 1; segments after a
					' step use style 0.
					If bLineBroken Then
						PlotLine(lStartLine, fLastStop, lEndLine, fLastStop, 0, afX, afY, anNumPoints, anStyleIndex, nCurveIndex)
					Else
						PlotLine(lStartLine, fLastStop, lEndLine, fLastStop, 1, afX, afY, anNumPoints, anStyleIndex, nCurveIndex)
					End If
					' This vertical segment joins the old level to the stepped level at the
					' crossing bar.
					PlotLine(lEndLine, fLastStop, lEndLine, fEntryPrice, 1, afX, afY, anNumPoints, anStyleIndex, nCurveIndex)
					lStartLine = lEndLine
					bLineBroken = True
				End If
			Next

			' Finish last curve then continue looking for entries
			If bLineBroken Then
				' The last level runs to the trade's exit bar as reported by the signals, not to
				' the exit found by CalculateExit.
				PlotLine(lStartLine, fEntryPrice, lExitRec, fEntryPrice, 0, afX, afY, anNumPoints, anStyleIndex, nCurveIndex)
			Else
				PlotLine(lStartLine, fEntryPrice, lExitRec, fEntryPrice, 1, afX, afY, anNumPoints, anStyleIndex, nCurveIndex)
			End If
		End While

		Return nCurveIndex

		Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
			EldeLin.modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMessage, False)
		End Try
	End Function

	Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
		Get
			Dim sMessage As String = String.Empty
			Try
				' Index 3 is the adjust parameter for applying user definable adjustment to stop
				Return (nParamIndex = 3)
			Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
				EldeLin.modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMessage, False)
			End Try
		End Get
	End Property
End Class
