' Implements a trade exit that trails a moving average: the stop sits a cushion below the average
' for longs and above it for shorts, and it fires once price crosses it. CalculateExit and Plot
' both get the average through GetMovingAvg, fill undefined bars with the close, and turn each
' average value into a stop level through GetStop, which converts the Cushion parameter from
' points, percent, ATR or pips. CalculateParam works the other way: it derives a cushion from a
' given stop level via GetCushion and writes it back into the Cushion parameter, the only
' parameter ParamAdjustable reports as adjustable. The stop stays inactive until price first
' touches the average, unless the base-class active flag starts it active.
#Region " Imports "
Imports System.Math
#End Region

' ----------------------------------------------------------------------
' Moving Average Line Flip Stops Option
' ----------------------------------------------------------------------
Public Class CStops_MovingAvg
	Inherits EldeLin.CStopBase

    ''' <summary>
    ''' Defaults are Periods 20, Max Bars 0, Cushion 0 and ATR Periods 14, with ATR as the price
    ''' unit. A Max Bars of 0 leaves the window bounded only by the existing exit bar. The order of
    ''' the three display settings matters, because Plot selects them by index 0, 1 and 2.
    ''' </summary>
    Public Sub New()
        MyBase.InitializeStop(True, True, enuPriceUnit.enuPriceUnitATR, True, True, True, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Moving Average CrossOver Stop", "MA", "Exits when the close crosses a moving average less a cushion.")
        MyBase.InitializeDisplaySettings(3, New String() {"Stop Level", "Inactive", "Moving Average"}, New System.Drawing.Color() {System.Drawing.Color.Red, System.Drawing.Color.DarkGray, System.Drawing.Color.Blue}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot, enuLineStyle.enuLineStyleSolid}, New Short() {1, 1, 1})
        MyBase.InitializeParameters(4, New String() {"Periods", "Max Bars", "Cushion", "ATR Periods"}, New enuParamType() {enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod}, New Single() {20, 0, 0, 14})
    End Sub

	' ----------------------------------------------------------------------
	' Summary
	' ----------------------------------------------------------------------
	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim sMsg As String = String.Empty

			' If FilterNativeException accepts an exception, the error is logged and the getter
			' returns Nothing, because no Return is reached after the catch.
			Try
				' Each unit gives the same sentence built from Periods and Cushion and differs
				' only in the trailing unit word. An unknown unit asserts in debug builds and
				' leaves out the unit.
				Select Case mnUnit
					Case EldeLin.enuPriceUnit.enuPriceUnitPoints
						Return "Moving Average CrossOver Stop using a " & mafParamValue(0).ToString() & " period moving average, and a cushion of " & mafParamValue(2).ToString() & " points."
					Case EldeLin.enuPriceUnit.enuPriceUnitPercent
						Return "Moving Average CrossOver Stop using a " & mafParamValue(0).ToString() & " period moving average, and a cushion of " & mafParamValue(2).ToString() & " percent."
					Case EldeLin.enuPriceUnit.enuPriceUnitATR
						Return "Moving Average CrossOver Stop using a " & mafParamValue(0).ToString() & " period moving average, and a cushion of " & mafParamValue(2).ToString() & " ATR."
					Case EldeLin.enuPriceUnit.enuPriceUnitPip
						Return "Moving Average CrossOver Stop using a " & mafParamValue(0).ToString() & " period moving average, and a cushion of " & mafParamValue(2).ToString() & " PIP."
					Case Else
						Debug.Assert(False)
						Return "Moving Average CrossOver Stop using a " & mafParamValue(0).ToString() & " period moving average, and a cushion of " & mafParamValue(2).ToString() & "."
				End Select
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			End Try
		End Get
	End Property

	' ----------------------------------------------------------------------
	' Calculate Exit during Analyze() or Backtest() (REQUIRED)
	' ----------------------------------------------------------------------
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
		' Scans the trade bar by bar from entry to the current exit bar, or to the Max Bars limit.
		' When the stop is hit, nExitBar and nSigExit are overwritten; when it is not hit,
		' tExitInfo keeps whatever exit it already held.
		Dim sMsg As String = String.Empty

		Try
			' Entry bar 0 is rejected because later steps read the bar before entry for the entry
			' price, the first stop and the ATR.
			If lEntryRec <= 0 Then Exit Sub
			' With ATR units and an ATR period that is not positive, no cushion can be computed,
			' so tExitInfo is left untouched.
			If mafParamValue(3) <= 0 AndAlso mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then Exit Sub ' Unable to calc ATR...

			' The stop starts active when the base-class flag says so; otherwise activation waits
			' for price to touch the average.
			tExitInfo.bActive = mbActive
			Dim afHigh() As Single
			Dim afLow() As Single
			Dim afEntryHigh() As Single
			Dim afEntryLow() As Single

			' With bCloseThruStop set, the exit test uses closes, so a bar exits only if it closes
			' through the stop rather than just trading through it.
			If bCloseThruStop Then
				afEntryHigh = oDP.ArrClose
				afEntryLow = oDP.ArrClose
			Else
				afEntryHigh = oDP.ArrHigh
				afEntryLow = oDP.ArrLow
			End If

			' The activation test compares the average with closes or with highs and lows
			' depending on mbUseClosePrice, separately from the exit test's choice.
			If mbUseClosePrice Then
				afHigh = oDP.ArrClose
				afLow = oDP.ArrClose
			Else
				afHigh = oDP.ArrHigh
				afLow = oDP.ArrLow
			End If

			Dim lGStart As Integer
			Dim lGEnd As Integer
			Dim lTemp As Integer	 ' Loop Counter

			' The entry value only feeds the percent cushion and the ATR fallback in GetStop.
			' enuOpen takes the entry bar's open, enuClose the prior close, enuHighLow the prior
			' low for longs or the prior high for shorts, and enuEntry keeps the caller's value.
			Select Case mnEntryCalcOption
				Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
					fEntryValue = oDP.Open(lEntryRec)
				Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
					fEntryValue = oDP.Close(lEntryRec - 1)
				Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
					If bLong Then fEntryValue = oDP.Low(lEntryRec - 1) Else fEntryValue = oDP.High(lEntryRec - 1)
				Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
					' DO NOTHING!
				Case Else
					Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
			End Select

			Dim afMov() As Single

			GetMovingAvg(oDP, afMov)

			' Without an average nothing can be computed, so the exit is left as it was.
			If afMov Is Nothing Then Exit Sub

			' Determine last bar to search for activation
			If mafParamValue(1) > 0 Then
				' Example: entry 100, Max Bars 10 and exit bar 150 give lGEnd 110; with exit bar
				' 105 the existing 105 is kept.
				If lEntryRec + mafParamValue(1) < tExitInfo.nExitBar Then
					lGEnd = lEntryRec + CInt(mafParamValue(1))
				Else
					lGEnd = tExitInfo.nExitBar
				End If
			Else
				lGEnd = tExitInfo.nExitBar
			End If

			' Bars whose average is still undefined (outside ±1E+38) get the close instead, and
			' lGStart moves to the last such bar. The loop stops at the first defined value, so
			' real averages are never replaced. If bar 100's average is already defined, lGStart
			' stays at 100.
			lGStart = lEntryRec
			For lTemp = lEntryRec To lGEnd
				' Make sure not to override existing data
				If afMov(lTemp) > -1.0E+38 And afMov(lTemp) < 1.0E+38 Then Exit For
				lGStart = lTemp
				afMov(lTemp) = oDP.Close(lTemp)
			Next


			' The first stop comes from the average on the bar before lGStart and seeds
			' fNextLossLevel, so each bar is tested against a level computed from the previous
			' bar.
			tExitInfo.fCurrentLossLevel = GetStop(oDP, lGStart, fEntryValue, afMov(lGStart - 1), bLong)
			tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

			' The long and short branches mirror each other. Longs activate when the high (or
			' close) reaches the average and exit when the low (or close) falls to the stop;
			' shorts use the opposite sides.
			If bLong Then
				' Evaluate each bar for stop exit execution
				For lTemp = lGStart To lGEnd
					' Set the current stop level (Based on the prior bar's value)
					tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

					' A bar that only activates the stop is not tested for exit on that same bar;
					' the first test comes on the following bar.
					If tExitInfo.bActive Then
						' Test for exit
						If afEntryLow(lTemp) <= tExitInfo.fCurrentLossLevel Then
							tExitInfo.nExitBar = lTemp
							tExitInfo.nSigExit = EldeLin.enuStops.enuStopMovAvgXOver
							Exit Sub
						End If
					ElseIf Not tExitInfo.bActive Then
						' nActiveBar records the first bar that activates the stop. The next-bar
						' level is recomputed from every bar's average, active or not, and always
						' passes lGStart so the ATR cushion stays fixed for the trade.
						tExitInfo.bActive = afHigh(lTemp) >= afMov(lTemp)
						If tExitInfo.bActive Then tExitInfo.nActiveBar = lTemp
					End If

					' Get the stop value for the next bar
					tExitInfo.fNextLossLevel = GetStop(oDP, lGStart, fEntryValue, afMov(lTemp), True)
				Next lTemp
			Else
				' Evaluate each bar for stop exit execution
				For lTemp = lGStart To lGEnd
					' Set the current stop level (Based on the prior bar's value)
					tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

					' Short mirror: a high (or close) at or above the stop exits.
					If tExitInfo.bActive Then
						' Test for exit
						If afEntryHigh(lTemp) >= tExitInfo.fCurrentLossLevel Then
							tExitInfo.nExitBar = lTemp
							tExitInfo.nSigExit = EldeLin.enuStops.enuStopMovAvgXOver
							Exit Sub
						End If
					ElseIf Not tExitInfo.bActive Then
						' Shorts activate when the low (or close) reaches down to the average.
						tExitInfo.bActive = afLow(lTemp) <= afMov(lTemp)
						If tExitInfo.bActive Then tExitInfo.nActiveBar = lTemp
					End If

					' Get the stop value for the next bar
					tExitInfo.fNextLossLevel = GetStop(oDP, lGStart, fEntryValue, afMov(lTemp), False)
				Next lTemp

			End If
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub

	''' <summary>
	''' Asks the data provider for the moving-average calculation, passing Periods and the
	''' exponential type value as its two parameters, and hands back its first single array through
	''' afMovAvg. The CType cast requires oDP to be a COTDPBase. On a filtered exception afMovAvg is
	''' left as passed in; CalculateExit and CalculateParam pass an unassigned array and check for
	''' Nothing afterwards.
	''' </summary>
	Public Sub GetMovingAvg(ByVal oDP As EldeLin.CNSDPBase, _
								ByRef afMovAvg() As Single)
		Dim sMsg As String = String.Empty

		Try
			Dim afX(1) As Single
			afX(0) = mafParamValue(0)
			afX(1) = EldeLin.enuMovingAvgType.exponential
			Dim oX As EldeLin.CCalculationsBase = CType(oDP, EldeLin.COTDPBase).GetDPCalculation(EldeLin.enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg, EldeLin.enuTerm.enuTermMedium, afX)
			afMovAvg = oX.ArraySingleData(0)
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub
	' ----------------------------------------------------------------------
	' Calculate Parameter during Optimization (OPTIONAL)
	' ----------------------------------------------------------------------
	Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
		' Inverse of GetStop: given a target stop level fStopLevel for the span lEntryRec to
		' lEndRec, it measures the stop's distance from the average with GetCushion. It then
		' stores that distance in the Cushion parameter, converted to the current unit.
		Dim sMsg As String = String.Empty

		Try
			If lEntryRec <= 0 Then Exit Sub
			' With ATR units and an ATR period that is not positive, the Cushion parameter is left
			' unchanged.
			If mafParamValue(3) <= 0 AndAlso mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then Exit Sub ' Unable to calc ATR...

			Dim fCushion As Single
			Dim fATR As Single

			' Use the exit calculation for entry price
			Select Case mnEntryCalcOption
				Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
					fEntryValue = oDP.Open(lEntryRec)
				Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
					fEntryValue = oDP.Close(lEntryRec - 1)
				Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
					If bLong Then fEntryValue = oDP.Low(lEntryRec - 1) Else fEntryValue = oDP.High(lEntryRec - 1)
				Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
					' DO NOTHING!
				Case Else
					Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
			End Select

			Dim afMov() As Single
			Dim lTemp As Integer

			GetMovingAvg(oDP, afMov)

			If afMov Is Nothing Then Exit Sub

			' Unlike CalculateExit, this fills every undefined bar in the range with its close,
			' not just a leading run.
			For lTemp = lEntryRec To lEndRec
				' Make sure not to override existing data
				If afMov(lTemp) <= -1.0E+38 Or afMov(lTemp) >= 1.0E+38 Then
					afMov(lTemp) = oDP.Close(lTemp)
				End If
			Next

			' The cushion is in price points here; the branches below rescale it to the configured
			' unit.
			fCushion = GetCushion(lEntryRec, lEndRec, afMov, fStopLevel, oDP, bLong)

			If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
				' Cushion is in points need to convert to ATR's
				fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(3))
				' Example: a 3-point cushion with an ATR of 1.5 on the bar before entry stores 2.
				' An ATR that is undefined or not positive leaves the Cushion parameter unchanged.
				If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
					mafParamValue(2) = fCushion / fATR
				End If
			ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
				' Cushion is in points need to convert to percent
				mafParamValue(2) = 100.0F * fCushion / fEntryValue
			ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
				' Pips apply only to forex symbols; any other symbol or unit stores the raw
				' points. For percent, a 1.5-point cushion on an entry value of 50 stores 3.
				mafParamValue(2) = fCushion / CSng(oDP.ProfitData.Pip)
			Else
				mafParamValue(2) = fCushion
			End If

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub

	' ----------------------------------------------------------------------
	' Determine Cushion on Moving Average Exit
	' ----------------------------------------------------------------------
	Private Function GetCushion(ByVal lEntry As Integer, _
										 ByVal lEnd As Integer, _
										 ByRef afMov() As Single, _
										 ByVal fStopLevel As Single, _
										 ByVal oDP As EldeLin.CNSDPBase, _
										 ByVal bLong As Boolean) As Single
		' Picks the bar whose average the stop is measured from. If any bar in lEntry..lEnd has
		' the previous bar's high (or close) at or above that bar's average for longs, or its low
		' at or below for shorts, the average at lEnd is used; otherwise the one at lEntry.
		' Despite its name, afClose holds highs unless mbUseClosePrice is set. Reading lX - 1
		' needs lEntry of at least 1, which CalculateParam checks.
		Dim fX As Single
		Dim afClose() As Single
		Dim afLow() As Single
		Dim lX As Integer
		Dim bCrossed As Boolean = False

		If mbUseClosePrice Then
			afClose = oDP.ArrClose
			afLow = oDP.ArrClose
		Else
			afClose = oDP.ArrHigh
			afLow = oDP.ArrLow
		End If

		For lX = lEntry To lEnd
			If bLong Then
				If afClose(lX - 1) >= afMov(lX) Then
					bCrossed = True
					Exit For
				End If
			ElseIf afLow(lX - 1) <= afMov(lX) Then
				bCrossed = True
				Exit For
			End If
		Next

		If bCrossed Then
			fX = afMov(lEnd)
		Else
			fX = afMov(lEntry)
		End If

		' The result is average minus stop for longs and stop minus average for shorts, so a stop
		' on the protective side gives a positive cushion; e.g. long, average 100, stop 97 gives
		' 3.
		Return IIf(bLong, fX - fStopLevel, fStopLevel - fX)
	End Function

	' ----------------------------------------------------------------------
	' Get Stop Level
	' ----------------------------------------------------------------------
	' Determine a single stop level using the input parameters, a bar in the 
	' price series, and a value representing the left chart reference point.
	' ----------------------------------------------------------------------
	Private Function GetStop(ByVal oDP As EldeLin.CNSDPBase, _
									 ByVal lEntryRec As Integer, _
									 ByVal fEntryValue As Single, _
									 ByVal fValue As Single, _
									 ByVal bLong As Boolean) As Single
		' Converts the Cushion parameter to points, offsets fValue by it (below for longs, above
		' for shorts) and rounds with RoundLevel using the symbol's tick size. ATR is read on the
		' bar before lEntryRec, so callers pass the same start bar throughout a trade. Example:
		' Cushion 2, ATR 1.5, average 100, long gives 97 before rounding.
		Dim fCushion As Single
		Dim fATR As Single

		' Calculate cushion
		If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
			fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(3))
			If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
				fCushion = mafParamValue(2) * fATR
			Else
				' When the ATR is undefined or not positive, a cushion of 1% of the entry value is
				' used instead.
				fCushion = fEntryValue * 0.01F
			End If
		ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
			' Example: an entry value of 50 with a Cushion of 2 percent gives 1 point.
			fCushion = fEntryValue * mafParamValue(2) / 100.0F
		ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip AndAlso _
			oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
			' Pips are scaled by the symbol's pip size only for forex; other symbols fall through
			' and use Cushion as raw points.
			fCushion = mafParamValue(2) * CSng(oDP.ProfitData.Pip)
		Else
			fCushion = mafParamValue(2)
		End If

		Return EldeLin.CStopBase.RoundLevel(fValue + CSng(IIf(bLong, -fCushion, fCushion)), oDP.TickSize)
	End Function

	' ----------------------------------------------------------------------
	' Plot Stop An Exit in the Chart (REQUIRED)
	' ----------------------------------------------------------------------
	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
		' For each trade from oSignals, draws the average and the stop ribbon between entry and
		' the trade's end, split at the activation bar. All segments are collected into the shared
		' axGPts and anGNumPts arrays and drawn in one call at the end.
		Dim sMsg As String = String.Empty

		Try
			If oDP.NumRec <= 0 Then Exit Sub
			If mafParamValue(3) <= 0 AndAlso mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then Exit Sub ' Unable to calc ATR...

			Dim afHigh() As Single
			Dim afLow() As Single
			Dim afMov() As Single
			Dim lTemp As Integer			' Bar Loop Counter
			Dim afStop() As Single		' Array Containing the Stop Values For Each Bar
			Dim lGStart As Integer
			Dim lGEnd As Integer
			Dim lActive As Integer
			Dim fEntryValue As Single
			Dim bLong As Boolean
			Dim bFound As Boolean
			Dim lEndRec As Integer
			Dim lTemp2 As Integer
			Dim lTemp3 As Integer
			Dim axGPts()() As Single
			Dim axGPOpts()() As Single
			Dim anGNumPts() As Integer
			Dim anGPOpts() As Short
			Dim nNumGPts As Integer

			' Determine the prices to compare the stop vs. the price data
			If mbUseClosePrice Then
				afHigh = oDP.ArrClose
				afLow = oDP.ArrClose
			Else
				afHigh = oDP.ArrHigh
				afLow = oDP.ArrLow
			End If

			' The average is fetched once and filled in per trade, so closes written for earlier
			' trades stay in the array for later ones.
			GetMovingAvg(oDP, afMov)

			' Find Start of Trade
			bFound = oSignals.GetNextTrade(0, lGStart, lEndRec, lTemp2, lTemp3, fEntryValue, bLong)
			' The loop stops when no trade is found or a trade starts at bar 0, which has no prior
			' bar for the entry and ATR calculations.
			Do While (bFound And lGStart > 0)
				' Redim the stop ribbon for the next trade
				ReDim afStop(oDP.NumRec - 1)
				' An lActive of -1 means not yet active. Max Bars then trims lEndRec; e.g. entry
				' 100 with Max Bars 10 ends the ribbon at 110.
				lActive = -1

				' Determine last bar to search for activation
				If mafParamValue(1) > 0 AndAlso lEndRec > lGStart + mafParamValue(1) Then lEndRec = lGStart + CInt(mafParamValue(1))

				' Trades ending at or before bar number Periods are skipped, and nothing is drawn
				' for them.
				If lEndRec > mafParamValue(0) Then
					For lTemp = lGStart To lEndRec
						' Make sure not to override existing data
						If afMov(lTemp) > -1.0E+38 And afMov(lTemp) < 1.0E+38 Then Exit For
						afMov(lTemp) = oDP.Close(lTemp)
					Next

					' Determine Entry Level for this Trade
					Select Case mnEntryCalcOption
						Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
							fEntryValue = oDP.Open(lGStart)
						Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
							fEntryValue = oDP.Close(lGStart - 1)
						Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
							If bLong Then fEntryValue = oDP.Low(lGStart - 1) Else fEntryValue = oDP.High(lGStart - 1)
						Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
							' DO NOTHING!
						Case Else
							Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
					End Select

					' Find the Protective Stop Values During the Trade
					lGEnd = lTemp
					afStop(lGEnd) = GetStop(oDP, lGEnd, fEntryValue, afMov(lGEnd), bLong)

					For lTemp = lGEnd To lEndRec
						' And binds tighter than Or, so this reads: long and the high reaches the
						' average, or short and the low reaches it, or the stop starts active.
						' Only the first such bar sets lActive.
						If bLong And afHigh(lTemp) >= afMov(lTemp) _
						Or Not bLong And afLow(lTemp) <= afMov(lTemp) _
						Or mbActive Then
							' Once active, each bar's stop follows that bar's average; before
							' that, the ribbon stays flat at the level derived from the average at
							' lGEnd.
							If lActive < 0 Then lActive = lTemp
						End If
						' Get the stop value
						If lActive >= 0 Then
							' We are active, calculate a new stop
							afStop(lTemp) = GetStop(oDP, lGEnd, fEntryValue, afMov(lTemp), bLong)

						Else
							' We are transitioning to active
							afStop(lTemp) = GetStop(oDP, lGEnd, fEntryValue, afMov(lGEnd), bLong)
						End If

					Next lTemp
					' With no activation, the whole span is drawn with the pre-activation setting.
					If lActive < 0 Then lActive = lEndRec

					' The fourth argument picks the display setting. Index 1 draws both series
					' before lActive; after it, the average uses index 0 and the stop index 2. The
					' segments share the lActive bar, so the lines join.
					PlotPolyLine(lGEnd, lActive, afMov, 1, axGPts, axGPOpts, anGNumPts, anGPOpts, nNumGPts)
					PlotPolyLine(lActive, lEndRec, afMov, 0, axGPts, axGPOpts, anGNumPts, anGPOpts, nNumGPts)
					PlotPolyLine(lGEnd, lActive, afStop, 1, axGPts, axGPOpts, anGNumPts, anGPOpts, nNumGPts)
					PlotPolyLine(lActive, lEndRec, afStop, 2, axGPts, axGPOpts, anGNumPts, anGPOpts, nNumGPts)
				End If
				' The next search starts from lTemp2, which GetNextTrade filled in for the
				' previous trade.
				bFound = oSignals.GetNextTrade(lTemp2, lGStart, lEndRec, lTemp2, lTemp3, fEntryValue, bLong)
			Loop

			' Create both polylines in one line series with different line styles
			PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, axGPts, axGPOpts, anGNumPts, anGPOpts, nNumGPts, manLineColor, manLineStyle, manLineWidth)
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub

	' ----------------------------------------------------------------------
	' Parameter Property
	' ----------------------------------------------------------------------
	Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
		Get
			' Only the Cushion parameter (index 2) is adjustable, matching CalculateParam, which
			' writes only that parameter. Any other index returns the Boolean default, False.
			Dim sMsg As String = String.Empty

			Try
				Select Case nParamIndex
					Case 2
						Return True
				End Select
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			End Try
		End Get
	End Property
End Class
