' Implements a profit-target exit whose level stays at one price for the whole trade. The level is
' the entry price moved in the trade's favour by the Target parameter, read as points, percent,
' pips or a multiple of ATR, and rounded to the tick size. CalculateExit and GetPlotInfo each
' re-derive the entry price from the entry option and call GetStop for the level. CalculateExit
' then scans bars for the first touch, while GetPlotInfo draws one flat segment per trade.
' CalculateParam runs the same formula backwards to turn a given level into a Target value, which
' is why only parameter 0 is reported as adjustable.
Option Explicit On

Imports System.Runtime.InteropServices

Imports EldeLin

Public Class CStops_FixedProfit
	Inherits CStopBase

    ''' <summary>
    ''' Parameters are stored in the order Target, ATR Periods, Max Bars, which the rest of the
    ''' class reads as mafParamValue(0), (1) and (2). A Max Bars of 0 means the exit has no bar
    ''' limit.
    ''' </summary>
    Public Sub New()
        MyBase.InitializeStop(False, False, enuPriceUnit.enuPriceUnitATR, True, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Fixed Profit Stop", "FP", "Exits when price reaches a fixed profit target from the entry price.")
        MyBase.InitializeDisplaySettings(1, New String() {"Target Level"}, New System.Drawing.Color() {System.Drawing.Color.Green}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, New Short() {1})
        MyBase.InitializeParameters(3, New String() {"Target", "ATR Periods", "Max Bars"}, New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger}, New Single() {4, 14, 0})
    End Sub

#Region "Public Properties"

	'MUST have a meaningful summary so users in the studies and strategies dialog get info about the exit method
	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				Dim sSummary As String
				' Only the unit word differs between cases. If building the text throws and the
				' filter catches it, the property falls through and returns Nothing.
				Select Case mnUnit
					Case enuPriceUnit.enuPriceUnitPoints
						sSummary = "Fixed Profit Stop with a target of " & mafParamValue(0).ToString & " points."

					Case enuPriceUnit.enuPriceUnitPercent
						sSummary = "Fixed Profit Stop with a target of " & mafParamValue(0).ToString & " percent."

					Case enuPriceUnit.enuPriceUnitATR
						sSummary = "Fixed Profit Stop with a target of " & mafParamValue(0).ToString() & " ATR."

					Case enuPriceUnit.enuPriceUnitPip
						sSummary = "Fixed Profit Stop with a target of " & mafParamValue(0).ToString & " PIPs."

					Case Else
						Debug.Assert(False, "")
						sSummary = "Fixed Profit Stop with a target of " & mafParamValue(0).ToString & "."

				End Select

				Return sSummary

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				' Reached only when FilterNativeException returns True; any other exception
				' propagates to the caller. Whatever sNativeInfo holds is appended to the logged
				' stack.
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property

#End Region

#Region "Public Methods"

	''' <summary>
	''' Scans forward from the entry bar for the first bar whose price reaches the fixed target and,
	''' if one does, overwrites tExitInfo.nExitBar and nSigExit. If no bar reaches it, the incoming
	''' nExitBar stays as the exit, but bActive and the profit levels are still written.
	''' </summary>
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
	  ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
	  ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)

		Dim sSummary As String = String.Empty

		Try
			' Every entry option except enuOpen reads bar lEntryRec - 1, so bar 0 cannot
			' be an entry.
			If lEntryRec <= 0 Then Exit Sub

			' ATR units need a positive period count. With ATR Periods at 0, the sub returns
			' before bActive or any level is written.
			If mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub

			' The entry option replaces the caller's fEntryValue: Open uses the entry bar's open,
			' Close the prior bar's close, HighLow the prior bar's high for longs and low for
			' shorts, and Entry keeps the value passed in.
			Select Case mnEntryCalcOption
				Case INSStops.enuEntryCalcOptions.enuOpen
					fEntryValue = oDP.Open(lEntryRec)
				Case INSStops.enuEntryCalcOptions.enuClose
					fEntryValue = oDP.Close(lEntryRec - 1)
				Case INSStops.enuEntryCalcOptions.enuHighLow
					If bLong Then
						fEntryValue = oDP.High(lEntryRec - 1)
					Else
						fEntryValue = oDP.Low(lEntryRec - 1)
					End If
				Case INSStops.enuEntryCalcOptions.enuEntry

				Case Else
					Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
			End Select

			tExitInfo.bActive = True

			' GetStop turns Target into a price. For example, a long with entry 100 and Target 4
			' ATR at an ATR of 2.5 gives 100 + 10 = 110 before tick rounding.
			tExitInfo.fCurrentProfitLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue)
			' A fixed target never moves, so the next level is a copy of the current one.
			tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel

			Dim afExitCalc() As Single
			Dim afDefaultlevel() As Single

			Dim lBar As Integer
			Dim lEndBar As Integer

			' Max Bars can only shorten the scan. Entry 50, Max Bars 5 and an existing exit at bar
			' 60 give an end bar of 55, while an existing exit at bar 52 keeps 52.
			If mafParamValue(2) > 0 Then
				If lEntryRec + mafParamValue(2) < tExitInfo.nExitBar Then
					lEndBar = lEntryRec + CInt(mafParamValue(2))
				Else
					lEndBar = tExitInfo.nExitBar
				End If
			Else
				lEndBar = tExitInfo.nExitBar
			End If

			' Close-through-stop tests closes in both directions; otherwise a long checks each
			' bar's high and a short each bar's low against the target.
			If bCloseThruStop Then
				afExitCalc = oDP.ArrClose()
				afDefaultlevel = oDP.ArrClose()
			Else
				afExitCalc = oDP.ArrHigh()
				afDefaultlevel = oDP.ArrLow()
			End If

			If bLong Then
				' The range includes both the entry bar and the end bar, and the first bar at or
				' above the level becomes the new exit.
				For lBar = lEntryRec To lEndBar
					If afExitCalc(lBar) >= tExitInfo.fCurrentProfitLevel Then
						tExitInfo.nExitBar = lBar
						tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedProfit
						Exit Sub
					End If
				Next
			Else
				' Shorts profit as price falls, so here the test is at or below the level.
				For lBar = lEntryRec To lEndBar
					If afDefaultlevel(lBar) <= tExitInfo.fCurrentProfitLevel Then
						tExitInfo.nExitBar = lBar
						tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedProfit
						Exit Sub
					End If
				Next
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSummary)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSummary, False)
		End Try

	End Sub

	''' <summary>
	''' Runs GetStop's formula in reverse: given a target price in fStopLevel, it writes the
	''' equivalent Target into mafParamValue(0). fStopLevel itself is never assigned here even
	''' though it is ByRef.
	''' </summary>
	Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
	 ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)

		Dim sSummary As String = String.Empty

		Try
			If lEntryRec <= 0 Then Exit Sub

			If mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub

			Select Case mnEntryCalcOption
				Case INSStops.enuEntryCalcOptions.enuOpen
					fEntryValue = oDP.Open(lEntryRec)
				Case INSStops.enuEntryCalcOptions.enuClose
					fEntryValue = oDP.Close(lEntryRec - 1)
				Case INSStops.enuEntryCalcOptions.enuHighLow
					If bLong Then
						fEntryValue = oDP.High(lEntryRec - 1)
					Else
						fEntryValue = oDP.Low(lEntryRec - 1)
					End If
				Case INSStops.enuEntryCalcOptions.enuEntry

				Case Else
					Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
			End Select

			' Distance is measured in the profitable direction. A long with entry 100 and level
			' 110 gives 10, while a short with the same numbers gives -10.
			Dim fDistance As Single = IIf(bLong, fStopLevel - fEntryValue, fEntryValue - fStopLevel)
			Dim fATR As Single
			If mnUnit = enuPriceUnit.enuPriceUnitATR Then
				' With an ATR of 2.5, a distance of 10 becomes Target 4. If the ATR is not a
				' positive value below 1E38, the parameter is left unchanged rather than taking
				' GetStop's 1% fallback.
				fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(1))

				If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
					mafParamValue(0) = fDistance / fATR
				End If
			ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
				' Entry 200 and a distance of 8 give a Target of 4 percent.
				mafParamValue(0) = 100 * fDistance / fEntryValue
			ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
				' Pips apply only to forex symbols; any other symbol set to the pip unit falls
				' through to raw points below.
				mafParamValue(0) = fDistance / CSng(oDP.ProfitData.Pip)
			Else
				mafParamValue(0) = fDistance
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSummary)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSummary, False)
		End Try

	End Sub

	''' <summary>
	''' Converts Target into a price distance for the selected unit, adds it to the entry for longs
	''' or subtracts it for shorts, then rounds to the symbol's tick size.
	''' </summary>
	Private Function GetStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
		ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single

		Dim fStop As Single
		Dim fATR As Single
		Dim fSpecialUnit As Single

		'Check for ATR jump to pips if not ATR
		If mnUnit = enuPriceUnit.enuPriceUnitATR Then
			' ATR is read at the bar before entry, so the level uses only data up to that bar.
			fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(1))

			' ATR values outside (0, 1E38) are treated as unavailable and replaced by 1% of the
			' entry price; for example, entry 50 gives a distance of 0.5.
			If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
				fSpecialUnit = mafParamValue(0) * fATR
			Else
				fSpecialUnit = fEntryValue * 0.01F
			End If

		ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
			' Entry 200 with Target 4 gives 8, so a long targets 208 and a short 192.
			fSpecialUnit = fEntryValue * mafParamValue(0) / 100

		ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
			fSpecialUnit = mafParamValue(0) * CSng(oDP.ProfitData.Pip)

		Else
			fSpecialUnit = mafParamValue(0)
		End If

		fStop = RoundLevel(fEntryValue + CSng(IIf(bLong, fSpecialUnit, -fSpecialUnit)), oDP.TickSize)

		Return fStop

	End Function

	''' <summary>
	''' Gets the per-trade segments from GetPlotInfo and draws them across bars 0 to NumRec - 1 with
	''' the configured colour, style and width.
	''' </summary>
	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
		ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
	 ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

		Dim sSummary As String = String.Empty
		Dim nNumOutputs As Integer

		Dim afX()() As Single
		Dim afY()() As Single
		Dim anStyleIndex() As Short
		Dim anNumPoints() As Integer

		Try
			nNumOutputs = GetPlotInfo(oDP, oSignals, oIndicators, anLongAdvisor, anShortAdvisor, afX, afY, anStyleIndex, anNumPoints)

			Call PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, nNumOutputs, _
				  manLineColor, manLineStyle, manLineWidth)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSummary)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSummary, False)
		End Try

	End Sub

	''' <summary>
	''' Walks every trade from oSignals and adds one horizontal segment per trade at its target
	''' level, from the entry bar to the exit bar. It returns the count PlotLine leaves in
	''' nOutputIndex, or 0 when there is no data or ATR Periods is not positive.
	''' </summary>
	Public Overrides Function GetPlotInfo(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
	  ByVal oIndicators As CIndicatorLibBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
	  ByRef afX As Single()(), ByRef afY As Single()(), ByRef anStyleIndex() As Short, ByRef anNumPoints() As Integer) As Integer

		Dim sSummary As String = String.Empty
		Dim lBar As Integer
		Dim lEndBar As Integer
		Dim fEntryValue As Single
		Dim fStopLevel As Single
		Dim fStopDistance As Single
		Dim fATR As Single
		Dim fSpecialUnit As Single

		Dim bLong As Boolean
		Dim nOutputIndex As Integer

		Dim lEntryBar As Integer
		Dim lExitBar As Integer
		Dim lNextBar As Integer
		Dim lVolume As Integer

		Dim bDone As Boolean

		Try
			If oDP.NumRec <= 0 Then Return 0

			If mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Return 0

			Dim afExitCalc() As Single
			Dim afDefaultlevel() As Single

			If mbUseClosePrice Then
				afExitCalc = oDP.ArrClose()
				afDefaultlevel = oDP.ArrClose()
			Else
				afExitCalc = oDP.ArrHigh()
				afDefaultlevel = oDP.ArrLow()
			End If

			bDone = oSignals.GetNextTrade(0, lEntryBar, lExitBar, lNextBar, lVolume, fEntryValue, bLong)
			' The walk stops when GetNextTrade returns False or at the first trade entering on bar
			' 0, because the entry options may read the bar before entry.
			While bDone And lEntryBar > 0
				' Max Bars trims the drawn segment the same way CalculateExit trims its scan;
				' entry 50, Max Bars 5 and exit 60 draw to bar 55.
				If mafParamValue(2) > 0 AndAlso lExitBar > lEntryBar + mafParamValue(2) Then
					lExitBar = lEntryBar + CInt(mafParamValue(2))
				End If

				Select Case mnEntryCalcOption
					Case INSStops.enuEntryCalcOptions.enuOpen
						fEntryValue = oDP.Open(lEntryBar)
					Case INSStops.enuEntryCalcOptions.enuClose
						fEntryValue = oDP.Close(lEntryBar - 1)
					Case INSStops.enuEntryCalcOptions.enuHighLow
						If bLong Then
							fEntryValue = oDP.High(lEntryBar - 1)
						Else
							fEntryValue = oDP.Low(lEntryBar - 1)
						End If
					Case INSStops.enuEntryCalcOptions.enuEntry

					Case Else
						Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
				End Select

				' This uses the same entry override and GetStop call as CalculateExit, so the
				' plotted level matches the level used for exits.
				fStopLevel = GetStop(oDP, oIndicators, bLong, lEntryBar, fEntryValue)

				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'STEP 3 PLOT ORDER - Plot the stop level
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				PlotLine(lEntryBar, fStopLevel, lExitBar, fStopLevel, 0, afX, afY, anNumPoints, anStyleIndex, nOutputIndex)

				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'STEP 4 PLOT ORDER - Get the next trade and continue
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				bDone = oSignals.GetNextTrade(lNextBar, lEntryBar, lExitBar, lNextBar, lVolume, fEntryValue, bLong)
			End While

			Return nOutputIndex

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSummary)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSummary, False)
		End Try

	End Function

	''' <summary>
	''' Only Target (index 0) is reported as adjustable, matching CalculateParam, which writes only
	''' that parameter.
	''' </summary>
	Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				Return nParamIndex = 0
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property

#End Region

End Class
