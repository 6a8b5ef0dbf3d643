'****************************************************************************************
'CStops_ProfitPivotPoint:  Profit Pivot Point Stop
'****************************************************************************************
Public Class CStops_ProfitPivotPoint
	Inherits EldeLin.CStopBase

    Public Sub New()
        MyBase.InitializeStop(False, False, enuPriceUnit.enuPriceUnitATR, enuTerm.enuTermMedium, True, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Profit Pivot Point", "PPP", "Exits at a profit target set from the pivot points before entry.")
        MyBase.InitializeDisplaySettings(2, New String() {"Target Level", "Pivot"}, New System.Drawing.Color() {System.Drawing.Color.Green, System.Drawing.Color.DarkGray}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot}, New Short() {1, 1})
        ' Defaults are a cushion of 0.5 in the ATR unit set above, 14 ATR periods and a bar cap of
        ' 0. CalculateExit and Plot treat a cap of 0 as no cap.
        MyBase.InitializeParameters(3, New String() {"Cushion", "ATR Periods", "Max Bars"}, New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger}, New Single() {0.5F, 14, 0})
    End Sub

	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim sNativeErrorInfo As String = String.Empty
			Try
				Dim sSummary As String
				Dim sTermDescription As String

				' The description is built from the term and the cushion unit. Parameter 0 is
				' printed as stored, so the defaults read "Profit Pivot Point (medium Term) with a
				' cushion of 0.5 ATR."
				Select Case mnTerm
				Case EldeLin.enuTerm.enuTermShort
					sTermDescription = "short Term"
				Case EldeLin.enuTerm.enuTermMedium
					sTermDescription = "medium Term"
				Case EldeLin.enuTerm.enuTermLong
					sTermDescription = "long Term"
				Case Else
					sTermDescription = "? term"
				End Select

				Select Case mnUnit
				Case EldeLin.enuPriceUnit.enuPriceUnitPoints
					sSummary = "Profit Pivot Point (" & sTermDescription & ") with a cushion of " & mafParamValue(0).ToString & " points."
				Case EldeLin.enuPriceUnit.enuPriceUnitPercent
					sSummary = "Profit Pivot Point (" & sTermDescription & ") with a cushion of " & mafParamValue(0).ToString & " percent."
				Case EldeLin.enuPriceUnit.enuPriceUnitATR
					sSummary = "Profit Pivot Point (" & sTermDescription & ") with a cushion of " & mafParamValue(0).ToString & " ATR."
				Case EldeLin.enuPriceUnit.enuPriceUnitPip
					sSummary = "Profit Pivot Point (" & sTermDescription & ") with a cushion of " & mafParamValue(0).ToString & " PIPs."
				Case Else
					Debug.Assert(False, "")
					sSummary = "Profit Pivot Point (" & sTermDescription & ") with a cushion of " & mafParamValue(0).ToString & "."
				End Select
				Summary = sSummary
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
				Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Sets the profit target for a trade entered at lEntryRec, then scans forward for the first
	''' bar that reaches it. On a hit, nExitBar moves back to that bar and nSigExit marks this stop.
	''' On no hit, tExitInfo keeps the exit bar it came in with.
	''' </summary>
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
		Const PROCNAME = "CalculateExit"
		Dim sNativeErrorInfo As String = String.Empty
		Dim afThru() As Single
		Dim afOtherThru() As Single
		Dim lRec As Integer
		Dim lLastStop As Integer
		Dim bValid As Boolean
		Dim nPP As Integer
		Dim fPP As Single
		Dim fPPAvgMove As Single

		Try
			' GetStop reads bar lEntryRec - 1, so an entry at bar 0 has no prior bar to use.
			If lEntryRec <= 0 Then Exit Sub
			' An ATR cushion needs a positive period count in parameter 1. The other units ignore
			' that parameter.
			If mafParamValue(1) <= 0 AndAlso mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then Exit Sub

			' The entry option overrides fEntryValue, except with enuEntry, which keeps the
			' caller's value. The value only matters for percent cushions and for the ATR
			' fallback.
			Select Case mnEntryCalcOption
				Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
					fEntryValue = oDP.Open(lEntryRec)
				Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
					fEntryValue = oDP.Close(lEntryRec - 1)
				Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
					If (bLong) Then
						fEntryValue = oDP.High(lEntryRec - 1)
					Else
						fEntryValue = oDP.Low(lEntryRec - 1)
					End If
				Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
					'Do nothing
				Case Else
					Debug.Assert(False, "Invalid entry calculation option in " & PROCNAME & "!")
			End Select

			' bActive is set before validity is known. When no pivot exists, the trade comes back
			' active with both levels at the 0 that GetStop returns.
			tExitInfo.bActive = True
			tExitInfo.fCurrentProfitLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, nPP, fPP, fPPAvgMove, bValid)  'get the 1st stop
			tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel
			If Not bValid Then Exit Sub

			' Parameter 2 limits how many bars after entry are checked. Example: entry at bar 100,
			' cap 5 and incoming exit bar 120 give a last bar of 105. With an incoming exit bar of
			' 103, the scan stops at 103.
			If mafParamValue(2) > 0 Then
				If lEntryRec + mafParamValue(2) < tExitInfo.nExitBar Then
					lLastStop = lEntryRec + CInt(mafParamValue(2))
				Else
					lLastStop = tExitInfo.nExitBar
				End If
			Else
				lLastStop = tExitInfo.nExitBar
			End If

			' With close-through, both sides test the close. Otherwise a long tests the high and a
			' short tests the low, so a touch within the bar counts.
			If (bCloseThruStop) Then
				afThru = oDP.ArrClose
				afOtherThru = oDP.ArrClose
			Else
				afThru = oDP.ArrHigh
				afOtherThru = oDP.ArrLow
			End If

			If bLong Then
				' The entry bar itself is tested. The first bar at or beyond the target sets the
				' exit, and later bars are not examined.
				For lRec = lEntryRec To lLastStop
					If (afThru(lRec) >= tExitInfo.fCurrentProfitLevel) Then
						tExitInfo.nExitBar = lRec
						tExitInfo.nSigExit = EldeLin.enuStops.enuStopProfitPivot
						Exit For
					End If
				Next lRec
			Else
				' A short target sits below the pivot low, so the test is at or under the level.
				For lRec = lEntryRec To lLastStop
					If (afOtherThru(lRec) <= tExitInfo.fCurrentProfitLevel) Then
						tExitInfo.nExitBar = lRec
						tExitInfo.nSigExit = EldeLin.enuStops.enuStopProfitPivot
						Exit For
					End If
				Next lRec
			End If
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
			Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Works backward from a wanted stop level in fStopLevel to the cushion that produces it, and
	''' stores that distance in parameter 0.
	''' </summary>
	Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
		Const PROCNAME = "CalculateExit"
		Dim sNativeErrorInfo As String = String.Empty
		Dim fDist As Single
		Dim fAboveBelow As Single
		Dim fPPAvgMove As Single
		Dim nPP As Integer
		Dim bValid As Boolean

		Try
			If lEntryRec <= 0 Then Exit Sub
			If mafParamValue(1) <= 0 AndAlso mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then Exit Sub

			Select Case mnEntryCalcOption
				Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
					fEntryValue = oDP.Open(lEntryRec)
				Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
					fEntryValue = oDP.Close(lEntryRec - 1)
				Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
					If (bLong) Then
						fEntryValue = oDP.High(lEntryRec - 1)
					Else
						fEntryValue = oDP.Low(lEntryRec - 1)
					End If
				Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
					'Do nothing
				Case Else
					Debug.Assert(False, "Invalid entry calculation option in " & PROCNAME & "!")
			End Select

			' The unit is switched to points and stays that way on this instance. GetStop then
			' uses the cushion as a raw price distance, which matches the distance stored below.
			mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPoints
			GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, nPP, fAboveBelow, fPPAvgMove, bValid)
			' When there is no pivot before entry, parameter 0 is left unchanged.
			If nPP < 0 Then Exit Sub
			' Example: a long with a projected level of 105 and a wanted stop of 103 stores a
			' cushion of 2. GetStop then gives 105 - 2 = 103 before tick rounding.
			If bLong Then
				fDist = fPPAvgMove - fStopLevel
			Else
				fDist = fStopLevel - fPPAvgMove
			End If

			mafParamValue(0) = fDist
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
			Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Takes the pivot in force on the bar before entry, projects it by the average recent swing,
	''' and pulls the result back toward entry by the cushion. The level is returned rounded to tick
	''' size. nPP, fPP and fPPAvgMove return the pivot bar, its price and the projected level. With
	''' no pivot, bOK stays False and the result is 0.
	''' </summary>
	Private Function GetStop(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByRef nPP As Integer, ByRef fPP As Single, ByRef fPPAvgMove As Single, ByRef bOK As Boolean) As Single
		Dim oZZ As EldeLin.CCalculationsBase
		Dim fBuf As Single
		Dim fClip As Single
		Dim Ave5 As Single
		Dim vParams() As Single = {1.0F}

		'Get the Profit Pivot Point
		bOK = False
		' Series 0 gives, for each bar, a bar index whose high is used for longs. Series 1 gives
		' one whose low is used for shorts. A negative index means there is none.
		oZZ = CType(oDP, EldeLin.COTDPBase).GetDPCalculation(EldeLin.enuDPCalculationType.enuDPCalculationTypePivotPoints, mnTerm, vParams)
		' The series is read at lEntryRec - 1, so only pivots present before the entry bar count.
		nPP = oZZ.IntegerData(CShort(IIf(bLong, 0, 1)), lEntryRec - 1)
		If nPP >= 0 Then
			bOK = True

			If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
				fBuf = oDP.ATREx(lEntryRec - 1, mafParamValue(1))
				' The ATR is used only when it is positive and below 1E+38. Otherwise the cushion
				' falls back to 1% of the entry value, e.g. 0.5 at an entry of 50.
				If fBuf > -1.0E+38 And fBuf < 1.0E+38 And fBuf > 0.0F Then
					fClip = mafParamValue(0) * fBuf
				Else
					fClip = fEntryValue * 0.01F
				End If
			Else
				If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
					' Example: an entry of 80 and a cushion of 0.5 percent give a distance of 0.4.
					fClip = fEntryValue * mafParamValue(0) / 100.0F
				Else
					' Pips are converted through the symbol's pip size only for forex. A pip
					' cushion on any other symbol is taken as points, like the points unit.
					If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
						fClip = mafParamValue(0) * CSng(oDP.ProfitData.Pip)
					Else
						fClip = mafParamValue(0)
					End If
				End If
			End If

			' Long example: pivot high 100, average move 8, ATR 4 and cushion 0.5 give a clip of 2
			' and a target of 108 - 2 = 106 before rounding.
			Ave5 = GetAvgMove(oDP, oZZ, lEntryRec)
			If bLong Then
				fPP = oDP.High(nPP)
				fPPAvgMove = fPP + Ave5
				GetStop = RoundLevel(fPPAvgMove - fClip, oDP.TickSize)
			Else
				' Shorts mirror this: the move is taken below the pivot low and the cushion is
				' added back, e.g. 50 - 6 + 1 = 45.
				fPP = oDP.Low(nPP)
				fPPAvgMove = fPP - Ave5
				GetStop = RoundLevel(fPPAvgMove + fClip, oDP.TickSize)
			End If
		End If
	End Function

	'get the average move after the prior extreme
	Private Function GetAvgMove(ByVal oDP As EldeLin.CNSDPBase, ByVal oZZ As EldeLin.CCalculationsBase, ByVal lEntryRec As Integer) As Single
		Dim anHighZZ() As Integer
		Dim anLowZZ() As Integer
		Dim lSameHighs As Integer
		Dim lSameLows As Integer
		Dim lRec As Integer
		Dim nMaxCount As Integer
		Dim nCount As Integer
		Dim fZZ As Single
		Dim fSum As Single

		' Walks back from the entry bar. Each run of bars with the same pivot high and low indexes
		' counts as one swing, and the function averages the high-to-low range of up to the four
		' most recent swings.
		anHighZZ = oZZ.ArrayIntegerData(0)
		anLowZZ = oZZ.ArrayIntegerData(1)
		nMaxCount = 4

		lSameHighs = anHighZZ(lEntryRec)
		lSameLows = anLowZZ(lEntryRec)
		fSum = 0.0F
		nCount = 0
		For lRec = lEntryRec To 1 Step -1
			' A swing is counted when its run ends going backward. So the oldest run, the one that
			' reaches bar 1 unchanged, is never counted, and bar 0 is never read.
			If lSameHighs <> anHighZZ(lRec) Or lSameLows <> anLowZZ(lRec) Then
				' Runs where either pivot index is negative are skipped and do not add to the
				' count.
				If lSameHighs >= 0 And lSameLows >= 0 Then
					nCount += 1
					fZZ = oDP.High(lSameHighs) - oDP.Low(lSameLows)
					fSum += Math.Abs(fZZ)
					' Example: swings of 6, 8, 10 and 4 give 28 / 4 = 7.
					If nCount >= nMaxCount Then Exit For
				End If
				lSameHighs = anHighZZ(lRec)
				lSameLows = anLowZZ(lRec)
			End If
		Next lRec
		' With no counted swing, the function returns 0, and the target becomes the pivot price
		' less the cushion.
		If nCount > 0 Then Return fSum / nCount
	End Function

	''' <summary>
	''' For each trade, builds the pivot projection and target segments in the shared arrays, then
	''' draws them all in one call.
	''' </summary>
	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
		Const PROCNAME = "CalculateExit"
		Dim sNativeErrorInfo As String = String.Empty
		Dim lTradeEnterRec As Integer
		Dim lTradeExitRec As Integer
		Dim lPrevTradeVersion As Integer
		Dim lTradeVersion As Integer
		Dim nEntryBar As Integer
		Dim nExitBar As Integer
		Dim bLong As Boolean
		Dim fEntryLevel As Single
		Dim bGot As Boolean
		Dim fStop As Single
		Dim fPP As Single
		Dim fAvgMovePP As Single
		Dim nPP As Integer
		Dim nStop As Integer
		Dim bValid As Boolean
		Dim arrPlotLines()() As Single
		Dim arrPlotPrices()() As Single
		Dim arrPlotCounts() As Integer
		Dim arrPlotColors() As Short
		Dim lNumPlotLines As Integer

		Try
			If (oDP.NumRec <= 0) Then Exit Sub
			If mafParamValue(1) <= 0 AndAlso mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then Exit Sub

			' Trades are fetched in order starting from version 0. The loop also ends at the first
			' trade whose entry record is 0 or less.
			bGot = oSignals.GetNextTrade(0, lTradeEnterRec, lTradeExitRec, lTradeVersion, nEntryBar, fEntryLevel, bLong)
			While (bGot) And (lTradeEnterRec > 0)
				' A trade held longer than parameter 2 bars is drawn only up to the capped bar.
				If mafParamValue(2) > 0 Then
					If lTradeExitRec > lTradeEnterRec + mafParamValue(2) Then lTradeExitRec = lTradeEnterRec + CInt(mafParamValue(2))
				End If

				Select Case mnEntryCalcOption
					Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
						fEntryLevel = oDP.Open(lTradeEnterRec)
					Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
						fEntryLevel = oDP.Close(lTradeEnterRec - 1)
					Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
						If (bLong) Then
							fEntryLevel = oDP.High(lTradeEnterRec - 1)
						Else
							fEntryLevel = oDP.Low(lTradeEnterRec - 1)
						End If
					Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
						'Do nothing
					Case Else
						Debug.Assert(False, "Invalid entry calculation option in " & PROCNAME & "!")
				End Select
				' The level comes from the same pivot, projection and cushion that CalculateExit
				' uses, so the drawn target matches the tested one.
				fStop = GetStop(oDP, oIndicators, bLong, lTradeEnterRec, fEntryLevel, nPP, fPP, fAvgMovePP, bValid)
				If bValid Then
					' Colour index 1 draws the pivot segments: first from the pivot price to the
					' projected level at the pivot bar, then a slope to the target at entry. Index
					' 0 draws the target flat from entry to the possibly capped exit.
					Call PlotLine(nPP, fPP, nPP, fAvgMovePP, 1, arrPlotLines, arrPlotPrices, arrPlotCounts, arrPlotColors, lNumPlotLines)
					Call PlotLine(nPP, fAvgMovePP, lTradeEnterRec, fStop, 1, arrPlotLines, arrPlotPrices, arrPlotCounts, arrPlotColors, lNumPlotLines)
					Call PlotLine(lTradeEnterRec, fStop, lTradeExitRec, fStop, 0, arrPlotLines, arrPlotPrices, arrPlotCounts, arrPlotColors, lNumPlotLines)
				End If
				' Passing back the version just read continues with the next trade.
				bGot = oSignals.GetNextTrade(lTradeVersion, lTradeEnterRec, lTradeExitRec, lTradeVersion, nEntryBar, fEntryLevel, bLong)
			End While
			' All collected segments are drawn across the whole record range at once.
			Call PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, arrPlotLines, arrPlotPrices, arrPlotCounts, arrPlotColors, lNumPlotLines, manLineColor, manLineStyle, manLineWidth)
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
			Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
		End Try
	End Sub

	Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
		Get
			Dim sNativeErrorInfo As String = String.Empty
			Try
				' Only index 0, the cushion, reports true. The ATR period at index 1 and the bar cap
				' at index 2 report false.
				ParamAdjustable = (nParamIndex = 0)
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
				Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
			End Try
		End Get
	End Property
End Class
