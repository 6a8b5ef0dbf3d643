' Defines five exit stops, each a subclass of EldeLin.CStopBase, that search the bars after an
' entry for a CCI-based or regression-based condition. Each constructor builds parallel
' per-parameter arrays and passes them to the base class's Initialize calls, along with names, a
' description and one red solid stop-level line. CalculateExit gets the entry bar and a
' TypeExitInfo whose nExitBar is the last bar to search. It reads the bar arrays from oDP, has
' oIndicators compute the needed series, and on the first bar that qualifies overwrites nExitBar
' with that bar and sets nSigExit to enuStopFixedLoss; if no bar qualifies, nExitBar keeps the
' value passed in. Plot draws nothing, and Summary only formats the first parameter with a word
' chosen by the price unit.
Imports System.Drawing

''' <summary>
''' Exits a long when the CCI drops from above zero to zero or below, and a short when it rises from
''' below zero to zero or above.
''' </summary>
Public Class CStops_WCIZLCross
	Inherits EldeLin.CStopBase

	''' <summary>
	''' Index k in every array belongs to parameter k. The only parameter is CCI Periods: default
	''' 14, shown from 1 to 100, optimized from 2 to 100 in steps of 5.
	''' </summary>
	Public Sub New()
		Dim bDefaultSwitches() As Boolean = {False}
		Dim flDefaultValues() As Single = {14}
		Dim flStartValues() As Single = {1}
		Dim flStopValues() As Single = {100}
		Dim flOptStartValues() As Single = {2}
		Dim flOptStopValues() As Single = {100}
		Dim flOptStepValues() As Single = {5}
		Dim bOptSwitches() As Boolean = {False}


		' The ATR price unit given here is one of the cases that Summary switches on through
		' MyBase.Unit; enuClose is the entry calculation option.
		MyBase.InitializeStop(False, True, EldeLin.enuPriceUnit.enuPriceUnitATR, False, True, False, EldeLin.INSStops.enuEntryCalcOptions.enuClose, False)
		MyBase.InitializeDescription("CCI Crossing ZL", "CCI Crossing ZL", "Signals an exit when the CCI crosses the zero line against the trade.")
		Dim sStopLevelNames() As String = {"Stop Level"}
		Dim clStopLevelColors() As Color = {Color.Red}
		Dim nStopLevel_LineStyles() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid}
		Dim nStopLevel_LineWidths() As Short = {1}

		' One stop level is declared, matching the single entries of the name, color, style and
		' width arrays.
		MyBase.InitializeDisplaySettings(1, sStopLevelNames, clStopLevelColors, nStopLevel_LineStyles, nStopLevel_LineWidths)


		Dim sParamNames() As String = {"CCI Periods"}
		Dim nParamTypes() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeInteger}

		MyBase.InitializeParameters(1, sParamNames, nParamTypes, flDefaultValues)
		MyBase.InitializeParameterDisplaySettings(flStartValues, flStopValues, bDefaultSwitches)
		MyBase.InitializeOptimization(flOptStartValues, flOptStopValues, flOptStepValues, bOptSwitches)

	End Sub
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)

		' CInt rounds to the nearest integer, and halves go to the even neighbor.
		Dim nCCI_Length As Integer = CInt(MyBase.ParameterValue(0))
		Dim hi() As Single
		Dim lo() As Single
		Dim cl() As Single
		Dim cci() As Single


		' A CCI length below 2 returns without writing tExitInfo, so bActive keeps whatever the
		' caller set.
		If nCCI_Length < 2 Then
			Exit Sub
		End If

		' The guard below requires lEntryRec >= 2 * nCCI_Length, so from there on this value is
		' always lEntryRec + 1. For example, CCI Periods 14 and entry 100 give max(101, 28) = 101.
		Dim nFirstBar As Integer = Math.Max(lEntryRec + 1, 2 * nCCI_Length)

		hi = oDP.ArrHigh
		lo = oDP.ArrLow
		cl = oDP.ArrClose

		' Entries earlier than two CCI lengths into the data get no search and are not marked
		' active.
		If lEntryRec < 2 * nCCI_Length Then
			Exit Sub
		End If

		' From here the stop counts as active even when no crossing is found.
		tExitInfo.bActive = True

		' The CCI window starts 2 * nCCI_Length - 1 bars before entry, clamped at bar 0. With CCI
		' Periods 14, entry 100 and nExitBar 150, it starts at bar 73 with a count of 78.
		oIndicators.indCCI(Math.Max(0, lEntryRec - 2 * nCCI_Length + 1), tExitInfo.nExitBar - lEntryRec + 2 * nCCI_Length, hi, lo, cl, nCCI_Length, cci)

		' Scanning starts one bar after entry, so i - 1 is never before the entry bar, and the
		' first qualifying bar wins. Example: cci(i - 1) = 12 and cci(i) = -3 make bar i the exit.
		' A value of exactly 0 counts as crossed, but the previous bar must be strictly above 0.
		If bLong Then
			For i As Integer = nFirstBar To tExitInfo.nExitBar
				If cci(i) <= 0 And cci(i - 1) > 0 Then
					tExitInfo.nExitBar = i
					tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss
					Exit Sub
				End If
			Next i
		Else
			' Mirror case for shorts: cci(i - 1) = -8 and cci(i) = 0 make bar i the exit.
			For i As Integer = nFirstBar To tExitInfo.nExitBar
				If cci(i) >= 0 And cci(i - 1) < 0 Then
					tExitInfo.nExitBar = i
					tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss
					Exit Sub
				End If
			Next i
		End If
	End Sub

	''' <summary>
	''' Empty, so the stop level declared in the constructor is never drawn by this class.
	''' </summary>
	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
	End Sub
	''' <summary>
	''' Reports ParameterValue(0), which here is CCI Periods, worded by MyBase.Unit. With the
	''' default 14 and the ATR unit, it reads "Sample Stop with a stop of 14 ATR."
	''' </summary>
	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim flStopLevel As Single = MyBase.ParameterValue(0)
			Dim sSummary As String
			Select Case MyBase.Unit
				Case EldeLin.enuPriceUnit.enuPriceUnitPoints
					sSummary = "Sample stop with a stop of " & Format(flStopLevel) & " points."
				Case EldeLin.enuPriceUnit.enuPriceUnitPercent
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " percent."
				Case EldeLin.enuPriceUnit.enuPriceUnitATR
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " ATR."
				Case EldeLin.enuPriceUnit.enuPriceUnitPip
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " PIP."
				Case Else
					' A unit outside the four listed only trips a debug assertion, and sSummary is
					' then returned without having been assigned.
					Debug.Assert(False)
			End Select
			Return (sSummary)
		End Get
	End Property
End Class


''' <summary>
''' Exits when the CCI's highest minus lowest value over a sliding Duration-bar window falls below
''' Cushion. The rule is the same for longs and shorts.
''' </summary>
Public Class CStops_WCIFlat
	Inherits EldeLin.CStopBase

	''' <summary>
	''' There are three parameters, CCI Periods (default 14), Duration (5) and Cushion (5), and
	''' index k of every array belongs to parameter k.
	''' </summary>
	Public Sub New()
		Dim bDefaultSwitches() As Boolean = {False, False, False}
		Dim flDefaultValues() As Single = {14, 5, 5}
		Dim flStartValues() As Single = {1, 1, 1}
		Dim flStopValues() As Single = {100, 100, 100}
		Dim flOptStartValues() As Single = {2, 2, 2}
		Dim flOptStopValues() As Single = {100, 100, 100}
		Dim flOptStepValues() As Single = {5, 5, 5}
		Dim bOptSwitches() As Boolean = {False, False, False}


		MyBase.InitializeStop(False, True, EldeLin.enuPriceUnit.enuPriceUnitATR, False, True, False, EldeLin.INSStops.enuEntryCalcOptions.enuClose, False)
		MyBase.InitializeDescription("CCI Flat", "CCI Flat", "Signals an exit when the CCI goes flat: its range over Duration bars is less than Cushion.")
		Dim sStopLevelNames() As String = {"Stop Level"}
		Dim clStopLevelColors() As Color = {Color.Red}
		Dim nStopLevel_LineStyles() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid}
		Dim nStopLevel_LineWidths() As Short = {1}

		MyBase.InitializeDisplaySettings(1, sStopLevelNames, clStopLevelColors, nStopLevel_LineStyles, nStopLevel_LineWidths)


		Dim sParamNames() As String = {"CCI Periods", "Duration", "Cushion"}
		' Duration is declared as a float, but CalculateExit rounds it with CInt, so 5.5 becomes 6
		' and 4.5 becomes 4.
		Dim nParamTypes() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeFloat}

		MyBase.InitializeParameters(3, sParamNames, nParamTypes, flDefaultValues)
		MyBase.InitializeParameterDisplaySettings(flStartValues, flStopValues, bDefaultSwitches)
		MyBase.InitializeOptimization(flOptStartValues, flOptStopValues, flOptStepValues, bOptSwitches)
	End Sub

	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
		' Duration is read first because it sizes the buffers below, and any value under 1 returns
		' before any work is done.
		Dim nRange_Length As Integer = CInt(MyBase.ParameterValue(1))
		Dim hi() As Single
		Dim lo() As Single
		Dim cl() As Single
		Dim cci() As Single
		Dim flCushion As Single
		Dim nCCI_Length As Integer


		If nRange_Length < 1 Then
			Exit Sub
		End If

		' Window-sized buffers; fltHigh and fltLow are then passed to indHighestHigh and
		' indLowestLow as their output arrays.
		Dim fltHigh(nRange_Length - 1) As Single
		Dim fltLow(nRange_Length - 1) As Single
		Dim fltRange(nRange_Length - 1) As Single

		flCushion = MyBase.ParameterValue(2)
		nCCI_Length = CInt(MyBase.ParameterValue(0))

		If nCCI_Length < 2 Then
			Exit Sub
		End If

		' No entry-bar guard follows, so for an early entry this can be later than lEntryRec + 1.
		' For example, CCI Periods 14 and entry 10 give bar 28.
		Dim nFirstBar As Integer = Math.Max(lEntryRec + 1, 2 * nCCI_Length)

		hi = oDP.ArrHigh
		lo = oDP.ArrLow
		cl = oDP.ArrClose

		' Every indicator call here is checked, and a reported failure returns before bActive is
		' set.
		If Not oIndicators.indCCI(Math.Max(0, lEntryRec - 2 * nCCI_Length + 1), tExitInfo.nExitBar - lEntryRec + 2 * nCCI_Length, hi, lo, cl, nCCI_Length, cci) Then
			Exit Sub
		End If

		' Window highs and lows of the CCI are requested for bars lEntryRec through nExitBar, a
		' count of nExitBar - lEntryRec + 1. With entry 100 and nExitBar 150, that count is 51.
		If Not oIndicators.indHighestHigh(lEntryRec, tExitInfo.nExitBar - lEntryRec + 1, cci, nRange_Length, fltHigh) Then
			Exit Sub
		End If

		If Not oIndicators.indLowestLow(lEntryRec, tExitInfo.nExitBar - lEntryRec + 1, cci, nRange_Length, fltLow) Then
			Exit Sub
		End If

		' A search range shorter than one window leaves the stop inactive, for example entry 100,
		' Duration 5 and nExitBar 104.
		If tExitInfo.nExitBar < lEntryRec + nRange_Length Then Exit Sub
		tExitInfo.bActive = True
		' The first bar tested is nFirstBar + Duration, so entry 100 with CCI Periods 14 and
		' Duration 5 starts at bar 106. Example: a window high of 40 and low of 37 gives a range
		' of 3, below the default Cushion of 5, so that bar exits. A range exactly equal to
		' Cushion does not trigger.
		For i As Integer = nFirstBar + nRange_Length To tExitInfo.nExitBar
			If fltHigh(i) - fltLow(i) < flCushion Then
				tExitInfo.nExitBar = i
				tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss
				Exit Sub
			End If
		Next i
	End Sub

	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
	End Sub
	''' <summary>
	''' ParameterValue(0) is CCI Periods here, not Duration or Cushion.
	''' </summary>
	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim flStopLevel As Single = MyBase.ParameterValue(0)
			Dim sSummary As String
			Select Case MyBase.Unit
				Case EldeLin.enuPriceUnit.enuPriceUnitPoints
					sSummary = "Sample stop with a stop of " & Format(flStopLevel) & " points."
				Case EldeLin.enuPriceUnit.enuPriceUnitPercent
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " percent."
				Case EldeLin.enuPriceUnit.enuPriceUnitATR
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " ATR."
				Case EldeLin.enuPriceUnit.enuPriceUnitPip
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " PIP."
				Case Else
					Debug.Assert(False)
			End Select
			Return (sSummary)
		End Get
	End Property
End Class

''' <summary>
''' Exits when the CCI turns back by at least Magnitude on the current bar, after being above
''' +Extreme (for a long) or below -Extreme (for a short) on the previous bar.
''' </summary>
Public Class CStops_WCIHFEStop
	Inherits EldeLin.CStopBase

	''' <summary>
	''' Defaults are CCI Periods 14, Extreme 200 and Magnitude 10. Extreme is shown from 50 to 200
	''' but optimized only from 50 to 100.
	''' </summary>
	Public Sub New()
		Dim bDefaultSwitches() As Boolean = {False, False, False}
		Dim flDefaultValues() As Single = {14, 200, 10}
		Dim flStartValues() As Single = {1, 50, 1}
		Dim flStopValues() As Single = {100, 200, 100}
		Dim flOptStartValues() As Single = {2, 50, 2}
		Dim flOptStopValues() As Single = {100, 100, 100}
		Dim flOptStepValues() As Single = {5, 5, 5}
		Dim bOptSwitches() As Boolean = {False, False, False}


		MyBase.InitializeStop(False, True, EldeLin.enuPriceUnit.enuPriceUnitATR, False, True, False, EldeLin.INSStops.enuEntryCalcOptions.enuClose, False)
		MyBase.InitializeDescription("CCI HFE Stop", "CCI Hook from Extreme", "Signals an exit when the CCI hooks back by Magnitude from beyond the Extreme level in the trade's direction.")
		Dim sStopLevelNames() As String = {"Stop Level"}
		Dim clStopLevelColors() As Color = {Color.Red}
		Dim nStopLevel_LineStyles() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid}
		Dim nStopLevel_LineWidths() As Short = {1}

		MyBase.InitializeDisplaySettings(1, sStopLevelNames, clStopLevelColors, nStopLevel_LineStyles, nStopLevel_LineWidths)


		Dim sParamNames() As String = {"CCI Periods", "Extreme", "Magnitude"}
		Dim nParamTypes() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeFloat}

		MyBase.InitializeParameters(3, sParamNames, nParamTypes, flDefaultValues)
		MyBase.InitializeParameterDisplaySettings(flStartValues, flStopValues, bDefaultSwitches)
		MyBase.InitializeOptimization(flOptStartValues, flOptStopValues, flOptStepValues, bOptSwitches)
	End Sub
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)

		Dim nCCI_Length As Integer = CInt(MyBase.ParameterValue(0))
		Dim flExtreme As Single
		Dim flMagnitude As Single
		Dim hi() As Single
		Dim lo() As Single
		Dim cl() As Single
		Dim cci() As Single


		If nCCI_Length < 2 Then
			Exit Sub
		End If

		' Extreme is a single threshold, and the short side compares against its negative.
		flExtreme = MyBase.ParameterValue(1)
		flMagnitude = MyBase.ParameterValue(2)
		hi = oDP.ArrHigh
		lo = oDP.ArrLow
		cl = oDP.ArrClose

		' This is set before the indicator call, with no entry-bar guard and no check of indCCI's
		' result, so any CCI length of 2 or more activates the stop.
		tExitInfo.bActive = True

		' For entries before bar 2 * nCCI_Length, the scan starts later than the bar after entry.
		' For example, CCI Periods 14 and entry 20 start at bar 28.
		Dim nFirstBar As Integer = Math.Max(lEntryRec + 1, 2 * nCCI_Length)

		oIndicators.indCCI(Math.Max(0, lEntryRec - 2 * nCCI_Length + 1), tExitInfo.nExitBar - lEntryRec + 2 * nCCI_Length, hi, lo, cl, nCCI_Length, cci)
		' Example with the defaults: cci(i - 1) = 230 is above 200, and cci(i) = 218 is at or
		' below 230 - 10 = 220, so bar i exits. A previous value of exactly 200 does not qualify.
		If bLong Then
			For i As Integer = nFirstBar To tExitInfo.nExitBar
				If cci(i) <= cci(i - 1) - flMagnitude And cci(i - 1) > flExtreme Then
					tExitInfo.nExitBar = i
					tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss
					Exit Sub
				End If
			Next i
		Else
			' Mirror case: cci(i - 1) = -230 is below -200, and cci(i) = -219 is at or above -230
			' + 10 = -220, so bar i exits.
			For i As Integer = nFirstBar To tExitInfo.nExitBar
				If cci(i) >= cci(i - 1) + flMagnitude And cci(i - 1) < -flExtreme Then
					tExitInfo.nExitBar = i
					tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss
					Exit Sub
				End If
			Next i
		End If
	End Sub

	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
	End Sub
	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim flStopLevel As Single = MyBase.ParameterValue(0)
			Dim sSummary As String
			Select Case MyBase.Unit
				Case EldeLin.enuPriceUnit.enuPriceUnitPoints
					sSummary = "Sample stop with a stop of " & Format(flStopLevel) & " points."
				Case EldeLin.enuPriceUnit.enuPriceUnitPercent
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " percent."
				Case EldeLin.enuPriceUnit.enuPriceUnitATR
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " ATR."
				Case EldeLin.enuPriceUnit.enuPriceUnitPip
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " PIP."
				Case Else
					Debug.Assert(False)
			End Select
			Return (sSummary)
		End Get
	End Property
End Class

''' <summary>
''' A trailing stop on the CCI itself: a long exits once the CCI falls Magnitude below the highest
''' value seen, and a short once it rises Magnitude above the lowest.
''' </summary>
Public Class CStops_WCIHook
	Inherits EldeLin.CStopBase

	Public Sub New()
		Dim bDefaultSwitches() As Boolean = {False, False}

		' Defaults are CCI Periods 14 and Magnitude 10.
		Dim flDefaultValues() As Single = {14, 10}
		Dim flStartValues() As Single = {1, 1}
		Dim flStopValues() As Single = {100, 100}
		Dim flOptStartValues() As Single = {2, 2}
		Dim flOptStopValues() As Single = {100, 100}
		Dim flOptStepValues() As Single = {5, 5}
		Dim bOptSwitches() As Boolean = {False, False}


		MyBase.InitializeStop(False, True, EldeLin.enuPriceUnit.enuPriceUnitATR, False, True, False, EldeLin.INSStops.enuEntryCalcOptions.enuClose, False)
		MyBase.InitializeDescription("CCI Hook", "CCI Hook", "Signals an exit when the CCI falls back by Magnitude from its best value since entry.")
		Dim sStopLevelNames() As String = {"Stop Level"}
		Dim clStopLevelColors() As Color = {Color.Red}
		Dim nStopLevel_LineStyles() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid}
		Dim nStopLevel_LineWidths() As Short = {1}

		MyBase.InitializeDisplaySettings(1, sStopLevelNames, clStopLevelColors, nStopLevel_LineStyles, nStopLevel_LineWidths)


		Dim sParamNames() As String = {"CCI Periods", "Magnitude"}
		Dim nParamTypes() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeFloat}

		MyBase.InitializeParameters(2, sParamNames, nParamTypes, flDefaultValues)
		MyBase.InitializeParameterDisplaySettings(flStartValues, flStopValues, bDefaultSwitches)
		MyBase.InitializeOptimization(flOptStartValues, flOptStopValues, flOptStepValues, bOptSwitches)
	End Sub
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)

		Dim nCCI_Length As Integer = CInt(MyBase.ParameterValue(0))
		Dim flMagnitude As Single
		Dim hi() As Single
		Dim lo() As Single
		Dim cl() As Single


		If nCCI_Length < 2 Then
			Exit Sub
		End If

		flMagnitude = MyBase.ParameterValue(1)
		hi = oDP.ArrHigh
		lo = oDP.ArrLow
		cl = oDP.ArrClose

		' As in the hook-from-extreme stop, the stop is marked active before the CCI is computed,
		' whatever the entry bar.
		tExitInfo.bActive = True

		Dim nFirstBar As Integer = Math.Max(lEntryRec + 1, 2 * nCCI_Length)

		Dim cci() As Single
		oIndicators.indCCI(Math.Max(0, lEntryRec - 2 * nCCI_Length + 1), tExitInfo.nExitBar - lEntryRec + 2 * nCCI_Length, hi, lo, cl, nCCI_Length, cci)
		' Both running extremes start at the entry bar's CCI. When nFirstBar is later than
		' lEntryRec + 1, the bars in between never update them.
		Dim flHighest As Single = cci(lEntryRec)
		Dim flLowest As Single = cci(lEntryRec)
		If bLong Then
			' Each bar is tested before it can raise the highest, so a bar never triggers against
			' its own value. Example: entry CCI 50 followed by 80, 95 and 84 lifts the highest to
			' 95, and 84 <= 95 - 10 = 85 exits on that bar.
			For i As Integer = nFirstBar To tExitInfo.nExitBar
				If cci(i) <= flHighest - flMagnitude Then
					tExitInfo.nExitBar = i
					tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss
					Exit Sub
				End If
				If cci(i) > flHighest Then flHighest = cci(i)
			Next i
		Else
			' Example: entry CCI -50 followed by -90 and -78 lowers the lowest to -90, and -78 >=
			' -90 + 10 = -80 exits.
			For i As Integer = nFirstBar To tExitInfo.nExitBar
				If cci(i) >= flLowest + flMagnitude Then
					tExitInfo.nExitBar = i
					tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss
					Exit Sub
				End If
				If cci(i) < flLowest Then flLowest = cci(i)
			Next i
		End If
	End Sub

	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
	End Sub
	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim flStopLevel As Single = MyBase.ParameterValue(0)
			Dim sSummary As String
			Select Case MyBase.Unit
				Case EldeLin.enuPriceUnit.enuPriceUnitPoints
					sSummary = "Sample stop with a stop of " & Format(flStopLevel) & " points."
				Case EldeLin.enuPriceUnit.enuPriceUnitPercent
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " percent."
				Case EldeLin.enuPriceUnit.enuPriceUnitATR
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " ATR."
				Case EldeLin.enuPriceUnit.enuPriceUnitPip
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " PIP."
				Case Else
					Debug.Assert(False)
			End Select
			Return (sSummary)
		End Get
	End Property
End Class

''' <summary>
''' Exits a long on the first close at or below that bar's least-squares regression value, and a
''' short on the first close at or above it. The CCI is not used.
''' </summary>
Public Class CStops_WCILSMA
	Inherits EldeLin.CStopBase

	Public Sub New()
		Dim bDefaultSwitches() As Boolean = {False}
		' The single parameter, LSMA Periods, defaults to 25.
		Dim flDefaultValues() As Single = {25}
		Dim flStartValues() As Single = {1}
		Dim flStopValues() As Single = {100}
		Dim flOptStartValues() As Single = {2}
		Dim flOptStopValues() As Single = {100}
		Dim flOptStepValues() As Single = {5}
		Dim bOptSwitches() As Boolean = {False}


		MyBase.InitializeStop(False, True, EldeLin.enuPriceUnit.enuPriceUnitATR, False, True, False, EldeLin.INSStops.enuEntryCalcOptions.enuClose, False)
		MyBase.InitializeDescription("CCI LSMA Stop", "CCI LSMA Stop", "Signals an exit when the Least Squares Moving Average moves against the direction of the trade.")
		Dim sStopLevelNames() As String = {"Stop Level"}
		Dim clStopLevelColors() As Color = {Color.Red}
		Dim nStopLevel_LineStyles() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid}
		Dim nStopLevel_LineWidths() As Short = {1}

		MyBase.InitializeDisplaySettings(1, sStopLevelNames, clStopLevelColors, nStopLevel_LineStyles, nStopLevel_LineWidths)


		Dim sParamNames() As String = {"LSMA Periods"}
		Dim nParamTypes() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeInteger}

		MyBase.InitializeParameters(1, sParamNames, nParamTypes, flDefaultValues)
		MyBase.InitializeParameterDisplaySettings(flStartValues, flStopValues, bDefaultSwitches)
		MyBase.InitializeOptimization(flOptStartValues, flOptStopValues, flOptStepValues, bOptSwitches)
	End Sub
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
		Dim flLSMAs() As Single

		Dim cl() As Single = oDP.ArrClose
		Dim nLSMA_Length As Integer = CInt(MyBase.ParameterValue(0))

		' The scan starts after entry but never before bar nLSMA_Length + 1. With the default 25,
		' entry 10 starts at bar 26 and entry 100 at bar 101.
		Dim nFirstBar As Integer = Math.Max(lEntryRec + 1, nLSMA_Length + 1)

		If nLSMA_Length < 1 Then
			Exit Sub
		End If

		tExitInfo.bActive = True
		' The curve is requested from bar 0 over nExitBar + 1 bars, which covers every bar the
		' loops below read by bar number.
		oIndicators.indLinearRegressionCurve(0, tExitInfo.nExitBar + 1, cl, nLSMA_Length, flLSMAs)

		' Example: a close of 101.2 against a regression value of 101.5 exits a long, and a close
		' equal to the value also exits.
		If bLong Then
			For i As Integer = nFirstBar To tExitInfo.nExitBar
				If cl(i) <= flLSMAs(i) Then
					tExitInfo.nExitBar = i
					tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss
					Exit Sub
				End If
			Next i
		Else
			' Example: a close of 99.8 against a regression value of 99.5 exits a short.
			For i As Integer = nFirstBar To tExitInfo.nExitBar
				If cl(i) >= flLSMAs(i) Then
					tExitInfo.nExitBar = i
					tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss
					Exit Sub
				End If
			Next i
		End If
	End Sub

	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
	End Sub
	''' <summary>
	''' ParameterValue(0) is LSMA Periods here, so with the defaults the text reads "Sample Stop
	''' with a stop of 25 ATR."
	''' </summary>
	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim flStopLevel As Single = MyBase.ParameterValue(0)
			Dim sSummary As String
			Select Case MyBase.Unit
				Case EldeLin.enuPriceUnit.enuPriceUnitPoints
					sSummary = "Sample stop with a stop of " & Format(flStopLevel) & " points."
				Case EldeLin.enuPriceUnit.enuPriceUnitPercent
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " percent."
				Case EldeLin.enuPriceUnit.enuPriceUnitATR
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " ATR."
				Case EldeLin.enuPriceUnit.enuPriceUnitPip
					sSummary = "Sample Stop with a stop of " & Format(flStopLevel) & " PIP."
				Case Else
					Debug.Assert(False)
			End Select
			Return (sSummary)
		End Get
	End Property
End Class
