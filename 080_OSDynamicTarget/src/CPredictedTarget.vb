''' <summary>
''' Implements a profit-target exit. A pivot-based target level is read at the entry bar, and the
''' trade exits on the first bar whose price reaches that level. The Target Method and Target Number
''' parameters become a retracement fraction, which CalculateExit, Plot and Summary each work out
''' the same way and then pass on as a percentage. CalculateExit and Plot both get the level from
''' modPivotTarget.CalculatePivotTarget. When that level is not positive or not on the profit side
''' of the entry, they fall back to modStops.GetContingencyLevel. CalculateExit scans the bars for
''' the hit, and Plot draws one flat line per trade from entry to exit.
''' </summary>
Public Class CPredictedTarget
    Inherits EldeLin.CStopBase

#Region "Initialization"
    '//--------------------------------------------------------------------------------------
    '// Initialize defaults. Must be called in new()
    '//--------------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()

        ' Passes the base stop settings, among them a percent price unit and enuEntry as the entry
        ' calculation option.
        InitializeStop(False, False, EldeLin.enuPriceUnit.enuPriceUnitPercent, False, True, False, EldeLin.INSStops.enuEntryCalcOptions.enuEntry, False)

        Dim sDescription As String = "Signals an exit when price moves to the profit side of a specified target level."
        InitializeDescription("Predicted Target", "Predicted Target", sDescription, "PT")

        ' A single display line; Plot draws with its color, style and width at index 0.
        Dim aLineNames As String() = {"Stop Level"}
        Dim aLineColors As System.Drawing.Color() = {System.Drawing.Color.Green}
        Dim aLineStyles As EldeLin.enuLineStyle() = {EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim aLineWidths As Short() = {1}
        InitializeDisplaySettings(aLineNames.Length, aLineNames, aLineColors, aLineStyles, aLineWidths)

        ' The parameter order fixes the ParameterValue indexes used below: 0 pivot sensitivity, 1
        ' ATR periods, 2 cycles, 3 all cycles (non-zero means True), 4 target method, 5 target
        ' number, 6 contingency level.
        Dim aParamNames As String() = {"Pivot Sensitivity", "ATR Periods", "Cycles", "All Cycles", "Target Method", "Target Number", "Contingency Level"}
        Dim aParamTypes As EldeLin.enuParamType() = {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeBoolean, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeFloat}
        ' Defaults are sensitivity 1, 14 ATR periods, 5 cycles, all cycles on, Fibonacci method,
        ' target number 1 (a 0.38 fraction) and contingency level 3.
        Dim aParamDefaults As Single() = {1, 14, 5, 1, 1, 1, 3}
        InitializeParameters(aParamNames.Length, aParamNames, aParamTypes, aParamDefaults)

        ' Target Method and Target Number are limited to 1..3, matching the three Select Case
        ' branches that derive the target fraction. The contingency level moves in 0.5 steps from
        ' 3 to 6, and no parameter is marked for optimization.
        Dim aParamsMins As Single() = {1, 2, 1, 0, 1, 1, 3}
        Dim aParamsMaxs As Single() = {5, 100, 10, 1, 3, 3, 6}
        Dim aParamsOptIncrements As Single() = {1, 1, 1, 1, 1, 1, 0.5F}
        Dim aParamsOptimize As Boolean() = {False, False, False, False, False, False, False}
        Dim aDisplayMins As Single() = {0, 2, 1, 0, 1, 1, 3}
        Dim aDisplayMaxs As Single() = {5, 100, 10, 1, 3, 3, 6}
        ' Only the contingency level has its display flag set.
        Dim aDisplayFlags As Boolean() = {False, False, False, False, False, False, True}
        InitializeParameterDisplaySettings(aDisplayMins, aDisplayMaxs, aDisplayFlags)
        InitializeOptimization(aParamsMins, aParamsMaxs, aParamsOptIncrements, aParamsOptimize)
    End Sub
#End Region

#Region "Calculate Signals"
    '//--------------------------------------------------------------------------------------
    '// Calculate exit points of a stop.
    '//--------------------------------------------------------------------------------------
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor As Short(), ByVal anShortAdvisor As Short(), ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
        Dim fPriceLevel As Single
        Dim oClose() As Single
        Dim oClosePercent() As Single
        Dim bSetStop As Boolean
        Dim nBar As Integer
        Dim fTargetStep() As Single
        Dim fTargetPct As Single

        '// Check for null entry record
        If lEntryRec <= 0 Then Return

        '// Can't calculate anything beyond last bar in data array
        If lEntryRec >= oDP.NumRec Then Return

        '// Validate parameters
        If ParameterValue(1) <= 0 Then Return

        '// Set Entry level
        Select Case mnEntryCalcOption
            ' The entry price is one of four: the prior bar's close, the given intrabar
            ' fEntryValue, the entry bar's open, or for enuHighLow the prior bar's high on longs
            ' and low on shorts. The lEntryRec <= 0 check above keeps lEntryRec - 1 in range.
            Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                '// Do nothing. Already have intrabar entry
            Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                If bLong = True Then
                    fEntryValue = oDP.High(lEntryRec - 1)
                Else
                    fEntryValue = oDP.Low(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        '// Set up for max valuer
        Select Case ParameterValue(4)
            ' Fibonacci: 0.26 + 0.12 * n gives 0.38, 0.50 and 0.62 for Target Number 1, 2 and 3. A
            ' method outside 1..3 matches no case and leaves fTargetPct at 0.
            Case 1      '// Fibonacci
                fTargetPct = 0.26 + (0.12 * ParameterValue(5))
            ' Tirone: 0.16 + 0.17 * n gives 0.33, 0.50 and 0.67 for Target Number 1, 2 and 3.
            Case 2      '// Tirone
                fTargetPct = 0.16 + (0.17 * ParameterValue(5))
            ' Fibonacci extension: number 1 gives exactly 1, while numbers 2 and 3 give 1.14 +
            ' 0.24 = 1.38 and 1.14 + 0.36 = 1.50.
            Case 3      '// Fibonacci Extension
                fTargetPct = IIf(ParameterValue(5) = 1, 1, 1.14 + (0.12 * ParameterValue(5)))
        End Select
        
        ' The exit is marked active before the target is computed, so it stays active even when
        ' the pivot calculation fails and the method returns without setting any level.
        tExitInfo.bActive = True

        ' The fraction is passed as a percentage, so 0.50 becomes 50, and the side flag is True
        ' for shorts. On failure the incoming exit bar and signal are left untouched.
        If modPivotTarget.CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), CInt(ParameterValue(2)), ParameterValue(3) <> 0, 100 * fTargetPct, oDP, bLong = False, fTargetStep, Nothing) = False Then Return
        ' Only the target at the entry bar is used, and it stays fixed for the whole trade.
        fPriceLevel = fTargetStep(lEntryRec)

        If bLong = True Then
            ' The pivot target counts only when it is positive and beyond the entry on the profit
            ' side. For example, a long entry at 100 with a target of 98 falls through to the
            ' contingency level.
            bSetStop = fPriceLevel > 0 AndAlso fPriceLevel > fEntryValue
        Else
            bSetStop = fPriceLevel > 0 AndAlso fPriceLevel < fEntryValue
        End If

        If bSetStop = True Then
            '// Calculate first step value
            tExitInfo.fCurrentProfitLevel = EldeLin.CStopBase.RoundLevel(fPriceLevel, oDP.TickSize)
        Else
            ' Fallback profit level built from the contingency multiple (parameter 6), the ATR
            ' periods and the entry price.
            tExitInfo.fCurrentProfitLevel = modStops.GetContingencyLevel(lEntryRec, bLong, mnUnit, ParameterValue(6), fEntryValue, CInt(ParameterValue(1)), False, oDP)
        End If

        ' Next equals current, so this target never moves after entry.
        tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel

        ' Longs test closes when mbUseClosePrice is set, otherwise bar highs.
        If bLong = True Then
            If mbUseClosePrice = True Then
                oClose = oDP.ArrClose
            Else
                oClose = oDP.ArrHigh
            End If
            ' The scan is bounded by the exit bar already in tExitInfo, so this target replaces
            ' that exit only when it is hit on or before that bar.
            For nBar = lEntryRec To tExitInfo.nExitBar
                ' The first bar at or above the target becomes the exit. With a target of 105 and
                ' highs of 103 then 106, the exit lands on the 106 bar.
                If oClose(nBar) >= tExitInfo.fCurrentProfitLevel Then
                    tExitInfo.nExitBar = nBar
                    tExitInfo.nSigExit = EldeLin.enuStops.enuStopProfitPivot '// Return the appropriate signal name
                    Return
                End If
            Next
        Else
            ' Shorts mirror the long side, testing closes or bar lows.
            If mbUseClosePrice = True Then
                oClosePercent = oDP.ArrClose
            Else
                oClosePercent = oDP.ArrLow
            End If
            For nBar = lEntryRec To tExitInfo.nExitBar
                ' The first bar at or below the target ends a short.
                If oClosePercent(nBar) <= tExitInfo.fCurrentProfitLevel Then
                    tExitInfo.nExitBar = nBar
                    tExitInfo.nSigExit = EldeLin.enuStops.enuStopProfitPivot '// Return the appropriate signal name
                    Return
                End If
            Next
        End If
    End Sub
#End Region

#Region " Plot "
    '//---------------------------------------------------------------------------------------------
    '// Plot the indicator
    '//---------------------------------------------------------------------------------------------
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor As Short(), ByVal anShortAdvisor As Short())
        Dim fStopLevel As Single
        Dim fPriceLevel As Single
        Dim bSetStop As Boolean
        Dim oClose() As Single
        Dim oClosePercent() As Single
        Dim bFound As Boolean
        Dim bSignalLong As Boolean
        Dim nEntryBar As Integer
        Dim nExitBar As Integer
        Dim nNextBar As Integer
        Dim nSignal As Integer
        Dim fEntryPrice As Single
        Dim oLongTarget() As Single
        Dim oShortTarget() As Single
        Dim fTargetPct As Single

        '// Check for null data
        If oDP.NumRec <= 0 Then Return

        '// Validate parameters
        If ParameterValue(1) <= 0 Then Return

        '// Set up for max valuer
        Select Case ParameterValue(4)
            ' Same fraction as in CalculateExit; the two must stay in step, or the plotted line
            ' will not match the level that triggers exits.
            Case 1      '// Fibonacci
                fTargetPct = 0.26 + (0.12 * ParameterValue(5))
            Case 2      '// Tirone
                fTargetPct = 0.16 + (0.17 * ParameterValue(5))
            Case 3      '// Fibonacci Extension
                fTargetPct = IIf(ParameterValue(5) = 1, 1, 1.14 + (0.12 * ParameterValue(5)))
        End Select

        '// Set all local variables
        If modPivotTarget.CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), CInt(ParameterValue(2)), ParameterValue(3) <> 0, 100 * fTargetPct, oDP, False, oLongTarget, Nothing) = False Then Return
        If modPivotTarget.CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), CInt(ParameterValue(2)), ParameterValue(3) <> 0, 100 * fTargetPct, oDP, True, oShortTarget, Nothing) = False Then Return

        If mbUseClosePrice = True Then
            oClose = oDP.ArrClose
            oClosePercent = oDP.ArrClose
        Else
            oClose = oDP.ArrHigh
            oClosePercent = oDP.ArrLow
        End If

        '// Loop thru the trades
        bFound = oSignals.GetNextTrade(0, nEntryBar, nExitBar, nNextBar, nSignal, fEntryPrice, bSignalLong)
        ' An entry at bar 0 on the first trade is skipped, since it has no prior bar.
        If bFound AndAlso nEntryBar = 0 Then bFound = oSignals.GetNextTrade(nExitBar, nEntryBar, nExitBar, nNextBar, nSignal, fEntryPrice, bSignalLong)

        ' Each trade's entry bar, exit bar, entry price and side come back through GetNextTrade's
        ' ByRef arguments.
        Do While bFound
            '// Set Entry level
            Select Case mnEntryCalcOption
                ' Same entry price options as CalculateExit, applied to each trade in turn.
                Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                    fEntryPrice = oDP.Close(nEntryBar - 1)
                Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                    '// Do nothing. Already have intrabar entry
                Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                    fEntryPrice = oDP.Open(nEntryBar)
                Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                    If bSignalLong = True Then
                        fEntryPrice = oDP.High(nEntryBar - 1)
                    Else
                        fEntryPrice = oDP.Low(nEntryBar - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in Plot!")
            End Select

            '// Set indicators for this trade
            If bSignalLong = True Then
                ' Same profit-side test as CalculateExit, using the array that matches this
                ' trade's side.
                fPriceLevel = oLongTarget(nEntryBar)
                bSetStop = fPriceLevel > 0 AndAlso fPriceLevel > fEntryPrice
            Else
                fPriceLevel = oShortTarget(nEntryBar)
                bSetStop = fPriceLevel > 0 AndAlso fPriceLevel < fEntryPrice
            End If

            If bSetStop = True Then
                '// Calculate first step value
                fStopLevel = EldeLin.CStopBase.RoundLevel(fPriceLevel, oDP.TickSize)
            Else
                ' Same contingency fallback as CalculateExit, so the plotted level matches the
                ' exit level.
                fStopLevel = modStops.GetContingencyLevel(nEntryBar, bSignalLong, mnUnit, ParameterValue(6), fEntryPrice, CInt(ParameterValue(1)), False, oDP)
            End If
            ' One flat segment at the level from the entry bar to the trade's exit bar.
            oPlot.PlotPriceLine(nEntryBar, fStopLevel, nExitBar, fStopLevel, manLineColor(0), LineStyle(0), LineWidth(0))

            ' The next search starts at this trade's exit bar, and the loop ends when no further
            ' trade is found.
            bFound = oSignals.GetNextTrade(nExitBar, nEntryBar, nExitBar, nNextBar, nSignal, fEntryPrice, bSignalLong)
        Loop
    End Sub
#End Region

#Region "Properties"
    '//--------------------------------------------------------------------------------------
    '// Return summary
    '//--------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim sSummary As String = ""
            Dim fTargetPct As Single

            ' Builds the text from the same fraction as the other methods, so Fibonacci with
            ' Target Number 2 reports a level of about 50%. A method outside 1..3 returns an empty
            ' string.
            Select Case ParameterValue(4)
                Case 1      '// Fibonacci
                    fTargetPct = 0.26 + (0.12 * ParameterValue(5))
                    sSummary = "Target stop set at the  " & Format(100 * fTargetPct) & "% Fibonacci Level."
                Case 2      '// Tirone
                    fTargetPct = 0.16 + (0.17 * ParameterValue(5))
                    sSummary = "Target stop set at the  " & Format(100 * fTargetPct) & "% Tirone Level."
                Case 3      '// Fibonacci Extension
                    fTargetPct = IIf(ParameterValue(5) = 1, 1, 1.14 + (0.12 * ParameterValue(5)))
                    sSummary = "Target stop set at the  " & Format(100 * fTargetPct) & "% Fibonacci Extension Level."
            End Select
            Return sSummary
        End Get
    End Property
#End Region

End Class
