''' <summary>
''' Implements a loss stop that trails in fixed steps. At entry it takes a step size from
''' modPivotTarget.CalculatePivotTarget, or uses the contingency distance when the pivot level is
''' not on the profit side, and places the first stop one step on the loss side. The stop stays
''' inactive until price reaches an offset one step into profit; each time price passes the offset,
''' the stop and the offset both move by whole steps. CalculateExit walks the bars to find the exit.
''' Plot repeats the same stepping for every trade, collects stepped segments through
''' modStops.PlotLine, and draws them together with modStops.PlotPriceMultiLine.
''' </summary>
Public Class CStopDynamicEights
    Inherits EldeLin.CStopBase


#Region "Initialization"
    '//--------------------------------------------------------------------------------------
    '// Initialize defaults. Must be called in new()
    '//--------------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()

        ' Passes the base stop settings, among them a percent price unit and enuEntry as the entry
        ' calculation option.
        InitializeStop(False, True, EldeLin.enuPriceUnit.enuPriceUnitPercent, True, True, False, EldeLin.INSStops.enuEntryCalcOptions.enuEntry, False)

        InitializeDescription("Dynamic Eights Stop", "Dynamic Eights Stop", EldeLin.modLocalize.TL("Signals an exit when price moves to the loss side of the dynamic target band. The band is adjusted when price reaches the next level."), "DES")

        Dim aLineColors As System.Drawing.Color() = {System.Drawing.Color.Purple, System.Drawing.Color.DarkGray}
        Dim aLineStyles As EldeLin.enuLineStyle() = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleDash}
        ' Two display lines, solid purple and dashed dark gray; names and widths are left as
        ' Nothing, and a picture from modStops.gofrmPictures is passed along.
        InitializeDisplaySettings(2, Nothing, aLineColors, aLineStyles, Nothing, modStops.gofrmPictures.picEights.Image)

        ' The parameter order fixes the ParameterValue indexes: 0 pivot sensitivity, 1 ATR
        ' periods, 2 cycles, 3 all cycles (non-zero means True), 4 contingency level.
        Dim aParamNames As String() = {"Pivot Sensitivity", "ATR Periods", "Cycles", "All Cycles", "Contingency Level"}
        Dim aParamTypes As EldeLin.enuParamType() = {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeBoolean, EldeLin.enuParamType.enuParamTypeFloat}
        Dim aParamDefaults As Single() = {1, 14, 5, 1, 3}
        InitializeParameters(aParamNames.Length, aParamNames, aParamTypes, aParamDefaults)

        ' The contingency level moves in 0.5 steps from 1 to 6, and no parameter is marked for
        ' optimization.
        Dim aParamsMins As Single() = {0, 2, 1, 0, 1}
        Dim aParamsMaxs As Single() = {5, 100, 10, 1, 6}
        Dim aParamsOptIncrements As Single() = {1, 1, 1, 1, 0.5F}
        Dim aParamsOptimize As Boolean() = {False, False, False, False, False}
        Dim aDisplayMins As Single() = {0, 2, 1, 0, 1}
        Dim aDisplayMaxs As Single() = {5, 100, 10, 1, 6}
        ' Only the contingency level has its display flag set.
        Dim aDisplayFlags As Boolean() = {False, False, False, False, True}
        InitializeParameterDisplaySettings(aDisplayMins, aDisplayMaxs, aDisplayFlags, Nothing, Nothing, Nothing)
        InitializeOptimization(aParamsMins, aParamsMaxs, aParamsOptIncrements, aParamsOptimize)
    End Sub
#End Region

#Region "Calculate Signals"
    '//--------------------------------------------------------------------------------------
    '// Calculate exit points of a stop.
    '//--------------------------------------------------------------------------------------
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor As Short(), ByVal anShortAdvisor As Short(), ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
        Dim fPriceLevel As Single
        Dim bSetStop As Boolean
        Dim fStep As Single
        Dim oClose() As Single
        Dim oClosePercent() As Single
        Dim fOffset As Single
        Dim nBar As Integer
        Dim nEnd As Integer
        Dim oHighs() As Single
        Dim oLows() As Single

        '// Check for null entry record
        If lEntryRec <= 0 Then Return

        '// Can't calculate anything beyond last bar in data array
        If lEntryRec >= oDP.NumRec Then Return

        '// Validate parameters
        If ParameterValue(1) <= 0 Then Return

        '// Set Entry level
        Select Case mnEntryCalcOption
            ' The entry price is one of four: the prior bar's close, the given intrabar
            ' fEntryValue, the entry bar's open, or for enuHighLow the prior bar's low on longs
            ' and high on shorts. The lEntryRec <= 0 check keeps lEntryRec - 1 in range.
            Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                '// Do nothing. Already have intrabar entry
            Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                If bLong = True Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        '// Set all local variables
        If modPivotTarget.CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), CInt(ParameterValue(2)), ParameterValue(3) <> 0, 100, oDP, bLong = False, oClosePercent, oClose) = False Then Return
        fPriceLevel = oClosePercent(lEntryRec)

        If bLong = True Then
            ' The pivot level counts only when it is positive and beyond the entry on the profit
            ' side; otherwise the contingency branch sets the stop.
            bSetStop = fPriceLevel > 0 AndAlso fPriceLevel > fEntryValue
        Else
            bSetStop = fPriceLevel > 0 AndAlso fPriceLevel < fEntryValue
        End If

        '// Set description
        If bSetStop = True Then
            ' The step is the absolute, tick-rounded pivot step at the entry bar. The first stop
            ' sits one step on the loss side, so entry 100 with step 2 gives 98 for a long and 102
            ' for a short.
            fStep = Math.Abs(EldeLin.CStopBase.RoundLevel(oClose(lEntryRec), oDP.TickSize))
            If bLong = True Then
                tExitInfo.fCurrentLossLevel = EldeLin.CStopBase.RoundLevel(fEntryValue - fStep, oDP.TickSize)
            Else
                tExitInfo.fCurrentLossLevel = EldeLin.CStopBase.RoundLevel(fEntryValue + fStep, oDP.TickSize)
            End If
        Else
            ' Without a usable pivot level, the contingency level becomes the first stop and the
            ' step is its distance from entry. A long entry at 100 with contingency 96 gives a
            ' step of 4.
            tExitInfo.fCurrentLossLevel = modStops.GetContingencyLevel(lEntryRec, bLong, mnUnit, ParameterValue(4), fEntryValue, CInt(ParameterValue(1)), True, oDP)
            If bLong = True Then
                fStep = fEntryValue - tExitInfo.fCurrentLossLevel
            Else
                fStep = tExitInfo.fCurrentLossLevel - fEntryValue
            End If
        End If

        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
        ' The stop starts inactive, so no exit can trigger until price first reaches the offset
        ' one step into profit.
        tExitInfo.bActive = False

        ' First trigger offset, one step on the profit side; a long entry at 100 with step 2 gives
        ' 102.
        fOffset = fEntryValue + CSng(IIf(bLong, fStep, -fStep))

        ' The scan ends at the incoming exit bar, so this stop replaces that exit only when it is
        ' hit on or before that bar.
        nEnd = tExitInfo.nExitBar

        ' Exit tests use closes when bCloseThruStop is set, otherwise lows for longs and highs for
        ' shorts.
        If bCloseThruStop = True Then
            oHighs = oDP.ArrClose
            oLows = oDP.ArrClose
        Else
            oHighs = oDP.ArrHigh
            oLows = oDP.ArrLow
        End If

        ' Offset tests use closes when mbUseClosePrice is set; otherwise the long side tests the
        ' low array and the short side the high array.
        If mbUseClosePrice = True Then
            oClose = oDP.ArrClose
            oClosePercent = oDP.ArrClose
        Else
            oClose = oDP.ArrHigh
            oClosePercent = oDP.ArrLow
        End If

        ' On each bar the next level is first promoted to current. A level raised on one bar can
        ' therefore stop the trade only from the following bar on.
        If bLong = True Then
            '// Set stops for long entry
            '//----------------------------------------------
            For nBar = lEntryRec To nEnd
                '// Set current stop value
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                '// Check for exit
                If tExitInfo.bActive = True And (oLows(nBar) <= tExitInfo.fCurrentLossLevel) Then
                    '// Exit on this bar
                    tExitInfo.nExitBar = nBar
                    tExitInfo.nSigExit = EldeLin.enuStops.enuStopEights '// Return the appropriate signal name
                    Return
                End If

                '// Check for price to move above offset
                If oClosePercent(nBar) >= fOffset Then
                    '// Do this to stop massive runaway in case of a computer error
                    If (oClosePercent(nBar) - fOffset) / fStep > 100 Then Return
                    ' These checks end the method without setting an exit when price is more than
                    ' 100 steps past the offset, or the offset is more than 10000 steps from zero.
                    If Math.Abs(fOffset / fStep) > 10000 Then Return

                    '// Set next stop value. Raise next stop to current stop value
                    tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

                    '// Find the next level
                    Do While oClosePercent(nBar) >= fOffset AndAlso fOffset > 0
                        '// Move stop up 1 unit
                        tExitInfo.fNextLossLevel = EldeLin.CStopBase.RoundLevel(tExitInfo.fNextLossLevel + fStep, oDP.TickSize)
                        ' Worked case: current stop 98, offset 102, step 2, tested price 105. The
                        ' next stop goes to 100 with offset 104, then to 102 with offset 106, and
                        ' the loop stops because 105 is below 106.
                        fOffset = fOffset + fStep
                    Loop
                    ' Activation is recorded together with the bar it happened on.
                    tExitInfo.bActive = True
                    tExitInfo.nActiveBar = nBar
                End If
            Next

        Else
            '// Set stops for a short entry
            '//----------------------------------------------
            For nBar = lEntryRec To nEnd
                '// Set current stop value
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                '// Check for exit
                If tExitInfo.bActive = True And (oHighs(nBar) >= tExitInfo.fCurrentLossLevel) Then
                    '// Exit on this bar
                    tExitInfo.nExitBar = nBar
                    tExitInfo.nSigExit = EldeLin.enuStops.enuStopEights '// Return the appropriate signal name
                    Return
                End If

                '// Check for price to move below offset
                If oClose(nBar) <= fOffset Then
                    '// Do this to stop massive runaway in case of a computer error
                    If (fOffset - oClose(nBar)) / fStep > 100 Then Return
                    ' Same guards as the long side, with the distance measured below the offset.
                    If Math.Abs(fOffset / fStep) > 10000 Then Return

                    '// Set next stop value. Lower next stop to current stop value
                    tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

                    '// Find the next level
                    Do While oClose(nBar) <= fOffset AndAlso fOffset > 0
                        '// Move stop down 1 unit
                        tExitInfo.fNextLossLevel = EldeLin.CStopBase.RoundLevel(tExitInfo.fNextLossLevel - fStep, oDP.TickSize)
                        ' Short mirror: entry 100, step 2, first stop 102, offset 98. A tested
                        ' high of 95 moves the next stop to 100 and then 98, and the offset to 96
                        ' and then 94.
                        fOffset = fOffset - fStep
                    Loop

                    ' From here on, any high at or above the current level ends the short.
                    tExitInfo.bActive = True
                    tExitInfo.nActiveBar = nBar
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
        Dim fStep As Single
        Dim oClose() As Single
        Dim oClosePercent() As Single
        Dim oLongLevel() As Single
        Dim oLongStep() As Single
        Dim oShortLevel() As Single
        Dim oShortStep() As Single
        Dim nBar As Integer
        Dim oX1()() As Single
        Dim oX2()() As Single
        Dim nColorIndex() As Integer
        Dim nStyleIndex() As Short
        Dim nLineCount As Integer
        Dim bSignalLong As Boolean
        Dim bFound As Boolean
        Dim bDrewLine As Boolean
        Dim nFirstBar As Integer
        Dim nExitBar As Integer
        Dim nNextBar As Integer
        Dim nSignal As Integer
        Dim fEntryPrice As Single
        Dim lEntryBar As Integer
        Dim fLastStop As Single
        Dim fEntryOffset As Single

        '// Check for null data
        If oDP.NumRec <= 0 Then Return

        '// Validate parameters
        If ParameterValue(1) <= 0 Then Return

        '// Set all local variables
        If modPivotTarget.CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), CInt(ParameterValue(2)), ParameterValue(3) <> 0, 100, oDP, False, oLongLevel, oLongStep) = False Then Return
        If modPivotTarget.CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), CInt(ParameterValue(2)), ParameterValue(3) <> 0, 100, oDP, True, oShortLevel, oShortStep) = False Then Return

        ' Same price choice as CalculateExit's offset tests. Plot makes no exit test of its own;
        ' each line runs to the exit bar supplied by oSignals.
        If mbUseClosePrice = True Then
            oClose = oDP.ArrClose
            oClosePercent = oDP.ArrClose
        Else
            oClose = oDP.ArrHigh
            oClosePercent = oDP.ArrLow
        End If

        '// Loop thru the trades
        bFound = oSignals.GetNextTrade(0, lEntryBar, nExitBar, nNextBar, nSignal, fEntryPrice, bSignalLong)
        ' An entry at bar 0 is skipped, since the entry options read the bar before entry.
        If bFound AndAlso lEntryBar = 0 Then bFound = oSignals.GetNextTrade(nNextBar, lEntryBar, nExitBar, nNextBar, nSignal, fEntryPrice, bSignalLong)
        ' The loop also stops at any later trade entering at bar 0, since the entry options read
        ' the bar before entry.
        Do While bFound And lEntryBar > 0
            ' bDrewLine tracks whether the stop has stepped yet within this trade, which decides
            ' the index passed to PlotLine.
            bDrewLine = False

            '// Set Entry level
            Select Case mnEntryCalcOption
                Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                    fEntryPrice = oDP.Close(lEntryBar - 1)
                Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                    '// Do nothing. Already have intrabar entry
                Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                    fEntryPrice = oDP.Open(lEntryBar)
                Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                    If bSignalLong = True Then
                        fEntryPrice = oDP.Low(lEntryBar - 1)
                    Else
                        fEntryPrice = oDP.High(lEntryBar - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            '// Set indicators for this entry
            If bSignalLong = True Then
                ' The step is read from the step array, while the profit-side test uses the level
                ' array, as in CalculateExit.
                fPriceLevel = oLongStep(lEntryBar)
                bSetStop = oLongLevel(lEntryBar) > 0 AndAlso oLongLevel(lEntryBar) > fEntryPrice
            Else
                fPriceLevel = oShortStep(lEntryBar)
                bSetStop = oShortLevel(lEntryBar) > 0 AndAlso oShortLevel(lEntryBar) < fEntryPrice
            End If

            '// Set description
            If bSetStop = True Then
                ' Same first stop as CalculateExit: one tick-rounded step on the loss side of the
                ' entry.
                fStep = Math.Abs(EldeLin.CStopBase.RoundLevel(fPriceLevel, oDP.TickSize))
                If bSignalLong = True Then
                    fLastStop = EldeLin.CStopBase.RoundLevel(fEntryPrice - fStep, oDP.TickSize)
                Else
                    fLastStop = EldeLin.CStopBase.RoundLevel(fEntryPrice + fStep, oDP.TickSize)
                End If
            Else
                ' Same contingency fallback as CalculateExit, with the step taken as the distance
                ' to the entry.
                fLastStop = modStops.GetContingencyLevel(lEntryBar, bSignalLong, mnUnit, ParameterValue(4), fEntryPrice, CInt(ParameterValue(1)), True, oDP)
                If bSignalLong = True Then
                    fStep = fEntryPrice - fLastStop
                Else
                    fStep = fLastStop - fEntryPrice
                End If
            End If

            '// Set all local variables
            fEntryOffset = fEntryPrice + CSng(IIf(bSignalLong, fStep, -fStep))

            '// Set stops for this entry
            nFirstBar = lEntryBar
            ' fLastStop and fEntryOffset carry the stepped stop and the next trigger across the
            ' trade's bars.
            For nBar = lEntryBar To nExitBar
                '// Check for price to reach the next level
                If ((bSignalLong = True And oClosePercent(nBar) >= fEntryOffset) Or (bSignalLong = False And oClose(nBar) <= fEntryOffset)) Then
                    '// Plot the current stop level
                    fStopLevel = fLastStop

                    '// Do this to stop massive runaway in case of a computer error
                    If (oClosePercent(nBar) - fEntryOffset) / fStep > 100 Then Return
                    ' Returning here also skips PlotPriceMultiLine, so none of the segments
                    ' gathered so far are drawn.
                    If Math.Abs(fEntryOffset / fStep) > 10000 Then Return

                    '// Move the stop to the next level
                    Do While ((bSignalLong = True And oClosePercent(nBar) >= fEntryOffset) Or (bSignalLong = False And oClose(nBar) <= fEntryOffset)) And fStep > 0
                        ' Same stepping as CalculateExit. The fStep > 0 test stops the loop when a
                        ' contingency distance is zero or negative, since the offset would then
                        ' never pass the price.
                        fLastStop = EldeLin.CStopBase.RoundLevel(fLastStop + CSng(IIf(bSignalLong, fStep, -fStep)), oDP.TickSize)
                        fEntryOffset = fEntryOffset + CSng(IIf(bSignalLong, fStep, -fStep))
                    Loop

                    '// Plot vert line(s) from last stop level
                    If bDrewLine = True Then
                        ' Closes the flat segment at the old level, running from the last change
                        ' to this bar; the fifth argument is 1 only while the stop has not yet
                        ' moved.
                        modStops.PlotLine(nFirstBar, fStopLevel, nBar, fStopLevel, 0, oX1, oX2, nColorIndex, nStyleIndex, nLineCount)
                    Else
                        modStops.PlotLine(nFirstBar, fStopLevel, nBar, fStopLevel, 1, oX1, oX2, nColorIndex, nStyleIndex, nLineCount)
                    End If
                    '// Start new line for current price level
                    modStops.PlotLine(nBar, fStopLevel, nBar, fLastStop, 1, oX1, oX2, nColorIndex, nStyleIndex, nLineCount)

                    ' The next flat segment starts at this bar.
                    nFirstBar = nBar
                    bDrewLine = True
                End If
            Next
            ' The final flat segment runs from the last change to the exit bar at the latest
            ' level, and uses 1 if the stop never moved.
            If bDrewLine = True Then
                '// Draw last line
                modStops.PlotLine(nFirstBar, fLastStop, nExitBar, fLastStop, 0, oX1, oX2, nColorIndex, nStyleIndex, nLineCount)
            Else
                '// Draw last line
                modStops.PlotLine(nFirstBar, fLastStop, nExitBar, fLastStop, 1, oX1, oX2, nColorIndex, nStyleIndex, nLineCount)
            End If

            ' The next search starts from nNextBar returned with this trade.
            bFound = oSignals.GetNextTrade(nNextBar, lEntryBar, nExitBar, nNextBar, nSignal, fEntryPrice, bSignalLong)
        Loop
        '// Plot the stops
        modStops.PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, oX1, oX2, nColorIndex, nStyleIndex, nLineCount, manLineColor, manLineStyle, manLineWidth)
    End Sub
#End Region

#Region "Properties"
    '//--------------------------------------------------------------------------------------
    '// Return summary
    '//--------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "Dynamic Rule of Eights"
        End Get
    End Property
#End Region

End Class
