' Implements a time-based exit that closes a trade which fails to move a minimum distance in its
' favour within a set number of bars. GetStop turns Minimum Gain into a price level above the
' entry for longs or below it for shorts, measured in points, percent, pips or ATR multiples.
' CalculateExit watches each bar from entry and cancels the inactivity exit as soon as price
' reaches that level; otherwise it moves the exit to entry plus Bars. Plot draws the same level
' for every trade, and ValidParameters checks the three parameters.
Option Explicit On

Imports System.Runtime.InteropServices

Imports EldeLin

Public Class CStops_Inactivity
	Inherits CStopBase

    ''' <summary>
    ''' Parameters are Bars, Minimum Gain and ATR Periods, read as mafParamValue(0), (1) and (2).
    ''' </summary>
    Public Sub New()
        MyBase.InitializeStop(True, False, enuPriceUnit.enuPriceUnitATR, True, False, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Inactivity exit", "IA", "Exits when the trade has not gained a minimum amount within a number of bars.")
        MyBase.InitializeDisplaySettings(1, New String() {"Minimum Gain"}, New System.Drawing.Color() {System.Drawing.Color.Orange}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, New Short() {1})
        MyBase.InitializeParameters(3, New String() {"Bars", "Minimum Gain", "ATR Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod}, New Single() {10, 1, 14})
    End Sub

#Region "Public Properties"

	'MUST have a meaningful summary so users in the studies and strategies dialog get info about the exit method
	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				Dim sSummary As String
				' Parameter 1 is the gain and parameter 0 the bar count, so the defaults read as a
				' minimum gain of 1 ATR within 10 bars.
				Select Case mnUnit
					Case enuPriceUnit.enuPriceUnitPoints
						sSummary = "Inactivity exit with a minimum gain of " & mafParamValue(1).ToString & " points within " & mafParamValue(0).ToString & " bars."

					Case enuPriceUnit.enuPriceUnitPercent
						sSummary = "Inactivity exit with a minimum gain of " & mafParamValue(1).ToString & " percent within " & mafParamValue(0).ToString & " bars."

					Case enuPriceUnit.enuPriceUnitATR
						sSummary = "Inactivity exit with a minimum gain of " & mafParamValue(1).ToString() & " ATR within " & mafParamValue(0).ToString & " bars."

					Case enuPriceUnit.enuPriceUnitPip
						sSummary = "Inactivity exit with a minimum gain of " & mafParamValue(1).ToString & " PIPs within " & mafParamValue(0).ToString & " bars."

					Case Else
						Debug.Assert(False, "")
						sSummary = "Inactivity exit with a minimum gain of " & mafParamValue(1).ToString & " within " & mafParamValue(0).ToString & " bars."

				End Select

				Return sSummary

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property

#End Region

#Region "Public Methods"

	''' <summary>
	''' Moves the exit to entry plus Bars when no bar from entry up to that point reaches the
	''' minimum-gain level. It leaves tExitInfo.nExitBar untouched when the gain is reached first or
	''' when the existing exit comes sooner.
	''' </summary>
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
		ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
		ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)

		Dim sSummary As String = String.Empty

		Try
			If lEntryRec <= 0 Then Exit Sub

			' A negative bar count disables the exit; this check and the ATR check both run before
			' bActive is set.
			If mafParamValue(0) < 0 Then Exit Sub

			If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub

			tExitInfo.bActive = True

			' Here HighLow measures from the prior bar's low for longs and its high for shorts, so
			' the gain is counted from the far side of that bar.
			Select Case mnEntryCalcOption
				Case INSStops.enuEntryCalcOptions.enuOpen
					fEntryValue = oDP.Open(lEntryRec)
				Case INSStops.enuEntryCalcOptions.enuClose
					fEntryValue = oDP.Close(lEntryRec - 1)
				Case INSStops.enuEntryCalcOptions.enuHighLow
					If bLong Then
						fEntryValue = oDP.Low(lEntryRec - 1)
					Else
						fEntryValue = oDP.High(lEntryRec - 1)
					End If
				Case INSStops.enuEntryCalcOptions.enuEntry

				Case Else
					Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
			End Select

			Dim afExitCalc() As Single
			Dim afDefaultlevel() As Single
			Dim fStop As Single = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue)

			' The close-price setting selects closes for both sides; otherwise longs test highs
			' and shorts test lows.
			If mbUseClosePrice Then
				afExitCalc = oDP.ArrClose()
				afDefaultlevel = oDP.ArrClose()
			Else
				afExitCalc = oDP.ArrHigh()
				afDefaultlevel = oDP.ArrLow()
			End If

			Dim lBar As Integer

			If bLong Then
				' Example: entry bar 20, Bars 10, existing exit at 40. If no high from bar 20 to
				' 30 reaches the level, bar 30 fails the gain test and passes the bar test, so the
				' exit becomes 30. If bar 27 reaches the level, the sub returns with the exit
				' still at 40. An existing exit at 25 ends the loop with no change.
				For lBar = lEntryRec To tExitInfo.nExitBar
					'Look for the stop first so it gets priority
					If afExitCalc(lBar) >= fStop Then Exit Sub

					' With Bars at 0, the entry bar itself passes this test, so the exit is set to
					' the entry bar unless that bar already reaches the gain.
					If lBar >= lEntryRec + mafParamValue(0) Then
						tExitInfo.nExitBar = lEntryRec + CInt(mafParamValue(0))
						tExitInfo.nSigExit = EldeLin.enuStops.enuStopInactivity
						Exit Sub
					End If
				Next
			Else
				' Shorts gain as price falls, so the gain test is at or below the level.
				For lBar = lEntryRec To tExitInfo.nExitBar
					'Look for the stop first so it gets priority
					If afDefaultlevel(lBar) <= fStop Then Exit Sub

					If lBar >= lEntryRec + mafParamValue(0) Then
						tExitInfo.nExitBar = lEntryRec + CInt(mafParamValue(0))
						tExitInfo.nSigExit = EldeLin.enuStops.enuStopInactivity
						Exit Sub
					End If
				Next
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSummary)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSummary, False)
		End Try

	End Sub

	''' <summary>
	''' Offsets the entry by Minimum Gain in the selected unit: times ATR, as a percent of entry, in
	''' pips (forex only) or as raw points. The offset is added for longs, subtracted for shorts,
	''' then rounded to the tick size. For example, entry 100, Minimum Gain 1 and ATR 3 give 103
	''' long and 97 short.
	''' </summary>
	Private Function GetStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
		ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single

		Dim fStop As Single
		Dim fATR As Single
		Dim fSpecialUnit As Single

		'Check for ATR jump to pips if not ATR
		If mnUnit = enuPriceUnit.enuPriceUnitATR Then
			fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(2))

			' ATR values outside (0, 1E38) fall back to 1% of the entry price.
			If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
				fSpecialUnit = mafParamValue(1) * fATR
			Else
				fSpecialUnit = fEntryValue * 0.01F
			End If

		ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
			fSpecialUnit = fEntryValue * mafParamValue(1) / 100

		ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
			fSpecialUnit = mafParamValue(1) * CSng(oDP.ProfitData.Pip)

		Else
			fSpecialUnit = mafParamValue(1)
		End If

		fStop = RoundLevel(fEntryValue + CSng(IIf(bLong, fSpecialUnit, -fSpecialUnit)), oDP.TickSize)

		Return fStop

	End Function


	''' <summary>
	''' Draws a flat line at each trade's minimum-gain level from the entry bar to the exit bar
	''' reported by oSignals, then renders all segments with the configured line settings. Nothing
	''' is drawn when there is no data or ATR Periods is not positive.
	''' </summary>
	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
	  ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
	  ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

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

		Dim afX()() As Single
		Dim afY()() As Single
		Dim anNumPoints() As Integer

		Dim anStyleIndex() As Short
		Dim nNumOutputs As Integer

		Try
			If oDP.NumRec <= 0 Then Exit Sub

			If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub

			bDone = oSignals.GetNextTrade(0, lEntryBar, lExitBar, lNextBar, lVolume, fEntryValue, bLong)
			' The walk stops at the first trade entering on bar 0, since the entry options may
			' read the bar before entry.
			While bDone And lEntryBar > 0

				Select Case mnEntryCalcOption
					Case INSStops.enuEntryCalcOptions.enuOpen
						fEntryValue = oDP.Open(lEntryBar)
					Case INSStops.enuEntryCalcOptions.enuClose
						fEntryValue = oDP.Close(lEntryBar - 1)
					Case INSStops.enuEntryCalcOptions.enuHighLow
						If bLong Then
							fEntryValue = oDP.Low(lEntryBar - 1)
						Else
							fEntryValue = oDP.High(lEntryBar - 1)
						End If
					Case INSStops.enuEntryCalcOptions.enuEntry

					Case Else
						Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
				End Select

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

			' The output count passed here is the value the PlotLine calls leave in nOutputIndex.
			Call PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, nOutputIndex, _
				  manLineColor, manLineStyle, manLineWidth)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSummary)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSummary, False)
		End Try
	End Sub

	''' <summary>
	''' Checks every parameter and returns False with a translated message if any fails. Integer
	''' parameters must be whole numbers from 0 to Int32.MaxValue; all others need only be
	''' non-negative and not above Single.MaxValue, which rejects positive infinity.
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Dim sNativeInfo As String = String.Empty
		Try
			Dim bValidParams As Boolean = True
			Dim nParamLoop As Integer
			For nParamLoop = 0 To mafParamValue.Length - 1
				If manParamType(nParamLoop) = enuParamType.enuParamTypeInteger Then
					' OrElse stops before CInt when the value is negative or beyond the Int32
					' range, so CInt cannot overflow. A value of 10.5 fails because CInt gives 10,
					' leaving a difference of 0.5.
					If mafParamValue(nParamLoop) < 0 OrElse CDbl(mafParamValue(nParamLoop)) > Int32.MaxValue OrElse Math.Abs(mafParamValue(nParamLoop) - CInt(mafParamValue(nParamLoop))) > 0 Then
						bValidParams = False
					End If
				Else
					If mafParamValue(nParamLoop) < 0 Or mafParamValue(nParamLoop) > Single.MaxValue Then
						bValidParams = False
					End If
				End If
			Next
			If Not bValidParams Then sErrorDescription = TL("Invalid Parameter")
			Return bValidParams
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

#End Region

End Class
