' Builds a trend system and two exit stops on countback levels and exponential averages.
' CGuppyCBLSystem fills countback high and low arrays with CGuppyCBL.CalculateCountback, then
' steps pivot state bar by bar through indInitializeWTPivots and CDevPivots.bCalculateGuppyPivots.
' It marks bars +1 or -1 in one array, which CreatePlot and CreateSignals turn into long and short
' signals. CGuppyFixedCBLStop fixes the stop at the entry bar's countback level. CGuppyTVLStop
' trails the stop to the fast average once the averages line up. Its Plot replays that rule for
' each trade and gathers polylines that PlotPriceMultiPolyLine sends to the plot in one call.
Imports System.Drawing
Imports EldeLin

Public Class CGuppyCBLSystem
    Inherits CSystemBase

    ''' <summary>
    ''' The line and parameter arrays are parallel: index k of each array describes line k or
    ''' parameter k. Their sizes must match the counts passed to InitializeDisplaySettings (3) and
    ''' InitializeParameters (2).
    ''' </summary>
    Public Sub New()
        Dim sMyDescription As String = "Detects Higher Low and Lower High Patterns"
        Dim anLineColor(2) As Color
        Dim asLineDescriptions(2) As String
        Dim alStyles(2) As enuLineStyle
        Dim anLineWidth(2) As Short
        Dim asParamDescriptions(1) As String
        Dim alParamTypes(1) As enuParamType
        Dim afParams(1) As Single
        Dim afIncrement(1) As Single
        Dim afStop(1) As Single
        Dim afStart(1) As Single
        Dim afMax(1) As Single
        Dim afMin(1) As Single
        Dim abDefault(1) As Boolean
        Dim abHide(1) As Boolean

        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription(232, "Guppy CBL System", "GCBL", sMyDescription)

        ' Index 0 and 1 style the long and short level lines, and index 2 styles the pivot line,
        ' as bPivotBars reads them through ArrLineColor and the related arrays.
        asLineDescriptions(0) = "CBL Long"
        asLineDescriptions(1) = "CBL Short"
        asLineDescriptions(2) = "Pivots"
        anLineColor(0) = Color.Green
        anLineColor(1) = Color.Red
        anLineColor(2) = Color.Gray
        alStyles(0) = enuLineStyle.enuLineStyleSolid
        alStyles(1) = enuLineStyle.enuLineStyleSolid
        alStyles(2) = enuLineStyle.enuLineStyleSolid
        anLineWidth(0) = 1
        anLineWidth(1) = 1
        anLineWidth(2) = 1

        InitializeDisplaySettings(3, asLineDescriptions, anLineColor, alStyles, anLineWidth)

        ' Count is passed straight to CGuppyCBL.CalculateCountback. Enforce Safe Line is read in
        ' bPivotBars, where only the value 0 turns the extra close-price test off.
        asParamDescriptions(0) = "Count"
        asParamDescriptions(1) = "Enforce Safe Line"
        alParamTypes(0) = enuParamType.enuParamTypeInteger
        alParamTypes(1) = enuParamType.enuParamTypeBoolean
        afParams(0) = 3
        ' -1 is the Visual Basic value of True, so the safe-line test is on by default because
        ' bPivotBars compares this parameter only with 0.
        afParams(1) = -1
        afIncrement(0) = 1
        afIncrement(1) = -1
        afStop(0) = 4
        afStop(1) = 0
        afStart(0) = 1
        afStart(1) = -1
        afMax(0) = 4
        afMax(1) = 0
        afMin(0) = 1
        afMin(1) = 1
        abDefault(0) = False
        abDefault(1) = False
        abHide(0) = False
        abHide(1) = False

        InitializeParameters(2, asParamDescriptions, alParamTypes, afParams)
        InitializeParameterDisplaySettings(afIncrement, afStop, abHide)
        InitializeOptimization(afStart, afMax, afMin, abDefault)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Only Count is checked, and the Boolean parameter is accepted as it is. On failure,
        ' sErrorDescription carries the message back to the caller.
        If (Me.ParameterValue(0) < 0 OrElse ParameterValue(0) > 4) Then
            sErrorDescription = "The Count parameter must be between 0 and 4."
            Return False
        End If
        Return True
    End Function

    'We simply plot the pivot down to the strategy.
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' With NumRec 0, n is -1 and Dim afPivots(-1) gives an empty array, so the next check can
        ' exit without indexing anything.
        Dim n As Integer = oDP.NumRec - 1
        Dim afPivots(n) As Single

        If n < 0 Then Exit Sub
        ' bPivotBars leaves 0 on bars without a signal. It returns False when there are too few
        ' bars or a countback call fails, and then nothing is plotted.
        If Not bPivotBars(oDP, oIndicators, afPivots, True, oPlot) Then Exit Sub

        ' Unlike CreateSignals, there is no 100-bar warm-up here, so the plot shows a marker for
        ' every flagged bar in the history.
        For i As Integer = 0 To n
            If afPivots(i) > 0 Then oSignals.AddSignal(enuSignals.enuSignalsLong, i)
            If afPivots(i) < 0 Then oSignals.AddSignal(enuSignals.enuSignalsShort, i)
        Next

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim n As Integer = oDP.NumRec - 1
        ' Signals are never issued before bar 100. For example, nStartRec 40 starts the loop at
        ' bar 100, while nStartRec 250 starts it at 250.
        Dim lStart As Integer = Math.Max(nStartRec, 100)
        Dim afPivots(n) As Single

        ' This also covers series with 100 bars or fewer, since n is then below lStart.
        If n < lStart Then Exit Sub
        ' Plotting is off, so the Nothing plot object is passed but never used inside bPivotBars.
        If Not bPivotBars(oDP, oIndicators, afPivots, False, CType(Nothing, CSystemPlotBase)) Then Exit Sub

        ' Pivots are computed over the whole series, so the state at nStartRec already reflects
        ' earlier bars. The window test below only limits which bars emit signals.
        For i As Integer = lStart To n
            If (afPivots(i) > 0 And i >= nStartRec And i <= nEndRec) Then oSignals.AddSignal(enuSignals.enuSignalsLong, i)
            If (afPivots(i) < 0 And i >= nStartRec And i <= nEndRec) Then oSignals.AddSignal(enuSignals.enuSignalsShort, i)
        Next

    End Sub

    ''' <summary>
    ''' Sets afLongIndicator to 1 at a long pivot bar and -1 at a short one when the safe-line test
    ''' passes. Other bars keep their earlier value. The pivot state (type, last pivot, bar, and the
    ''' pivot arrays) is seeded once and then advanced bar by bar, so the same variables must flow
    ''' through both pivot calls in this order. When bPlot is True, the same pass draws each pivot
    ''' and its level lines.
    ''' </summary>
    Private Function bPivotBars(ByRef oDP As CNSDPBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByRef afLongIndicator() As Single, _
                                    ByVal bPlot As Boolean, _
                                    ByRef oPlot As CSystemPlotBase) As Boolean

        ' The pivot arrays have indexes 0 to 3, so four elements each. Only index 0 is read below.
        Dim nMaxPivots As Integer = 3
        Dim anPivotBar(nMaxPivots) As Integer
        Dim anPivotType(nMaxPivots) As Integer
        Dim afPivotLevel(nMaxPivots) As Single
        Dim afPivotLow(nMaxPivots) As Single
        Dim nCurPivotType As Integer
        Dim fLastPivot As Single
        Dim nBarIndex As Integer
        Dim nCurPivotBar As Integer
        Dim fCurPivotLevel As Single
        Dim fPrevPivotLevel As Single
        ' Both countback arrays cover every bar and are handed to bCalculateGuppyPivots on each
        ' step.
        Dim afCBH(oDP.NumRec - 1) As Single
        Dim afCBL(oDP.NumRec - 1) As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim bValidPivot As Boolean

        ' The first 21 bars seed the pivot state. A series of 21 bars or fewer returns False
        ' before any work is done.
        Dim PivotDelay As Integer = 21

        If PivotDelay >= oDP.NumRec Then Return False
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose
        ' The Boolean argument picks the side: True builds the high-side array afCBH from highs,
        ' and False builds afCBL from lows. The stop classes below use the same convention.
        If Not CGuppyCBL.CalculateCountback(0, oDP.NumRec, oDP.ArrHigh, ParameterValue(0), True, afCBH) Then Return False
        If Not CGuppyCBL.CalculateCountback(0, oDP.NumRec, oDP.ArrLow, ParameterValue(0), False, afCBL) Then Return False

        ' Seeds the shared pivot state from the warm-up bars. The loop then starts at PivotDelay
        ' so that no bar is counted twice.
        oIndicators.indInitializeWTPivots(afHigh, _
                                            afLow, _
                                            afClose, _
                                            nCurPivotType, _
                                            fLastPivot, _
                                            nCurPivotBar, _
                                            anPivotBar, _
                                            afPivotLevel, _
                                            anPivotType, _
                                            afPivotLow, _
                                            bValidPivot, _
                                            nMaxPivots, _
                                            PivotDelay)

        For nBarIndex = PivotDelay To oDP.NumRec - 1

            ' Returns the current pivot level for this bar and advances the shared state.
            ' bValidPivot tells the code below whether a pivot has been reported.
            fCurPivotLevel = CDevPivots.bCalculateGuppyPivots(afHigh(nBarIndex), _
                                                                afLow(nBarIndex), _
                                                                afClose(nBarIndex), _
                                                                afClose, _
                                                                nBarIndex, _
                                                                nCurPivotType, _
                                                                fLastPivot, _
                                                                nCurPivotBar, _
                                                                anPivotBar, _
                                                                afPivotLevel, _
                                                                anPivotType, _
                                                                afPivotLow, _
                                                                bValidPivot, _
                                                                fPrevPivotLevel, _
                                                                afCBL, _
                                                                afCBH)

            ' Bars without a reported pivot are skipped, so their entries stay as the caller
            ' allocated them (0).
            If bValidPivot Then
                If bPlot Then oPlot.PlotPriceLine(anPivotType(0), afPivotLow(0), anPivotBar(0), afPivotLevel(0), ArrLineColor(2), ArrLineStyle(2), ArrLineWidth(2))

                ' Type 1 is the long case. bValidPivot is cleared once handled, before the next
                ' call to bCalculateGuppyPivots.
                If nCurPivotType = 1 And bValidPivot Then
                    bValidPivot = False
                    ' The safe line mirrors afPivotLevel(0) about the current level. For level 10
                    ' and afPivotLevel(0) 9, the line is 11: a close of 10.5 marks a long, and
                    ' 11.5 does not. With the parameter at 0, the bar is always marked.
                    If oDP.ArrClose(nBarIndex) < (2 * fCurPivotLevel - afPivotLevel(0)) Or ParameterValue(1) = 0 Then afLongIndicator(nBarIndex) = 1
                    ' Draws the long level horizontally from the pivot bar up to the current bar.
                    If bPlot Then oPlot.PlotPriceLine(anPivotBar(0), fCurPivotLevel, nBarIndex, fCurPivotLevel, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
                    ' The mirrored safe line is drawn only when the safe-line test is on, so the
                    ' plot matches the rule used for the signal.
                    If bPlot And ParameterValue(1) <> 0 Then oPlot.PlotPriceLine(anPivotBar(0), (2 * fCurPivotLevel - afPivotLevel(0)), nBarIndex, (2 * fCurPivotLevel - afPivotLevel(0)), ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
                ElseIf nCurPivotType = -1 And bValidPivot Then
                    bValidPivot = False
                    ' The short side mirrors afPivotLow(0) instead. For level 10 and afPivotLow(0)
                    ' 11, the line is 9: a close of 9.5 marks a short, and 8.5 does not.
                    If oDP.ArrClose(nBarIndex) > (2 * fCurPivotLevel - afPivotLow(0)) Or ParameterValue(1) = 0 Then afLongIndicator(nBarIndex) = -1
                    If bPlot Then oPlot.PlotPriceLine(anPivotType(0), fCurPivotLevel, nBarIndex, fCurPivotLevel, ArrLineColor(1), ArrLineStyle(1), ArrLineWidth(1))
                    If bPlot And ParameterValue(1) <> 0 Then oPlot.PlotPriceLine(anPivotType(0), (2 * fCurPivotLevel - afPivotLow(0)), nBarIndex, (2 * fCurPivotLevel - afPivotLow(0)), ArrLineColor(1), ArrLineStyle(1), ArrLineWidth(1))
                Else
                    ' A reported pivot of any other type writes an explicit 0 for this bar.
                    afLongIndicator(nBarIndex) = 0
                End If
            End If

        Next

        ' Returns True even when no bar was marked, so callers cannot tell an empty result from a
        ' quiet market.
        Return True
    End Function

End Class

Public Class CGuppyFixedCBLStop
    Inherits CStopBase

    ''' <summary>
    ''' Registers a stop with one display line for the active level and one Count parameter, with
    ''' default 3, stepped by 1, and range 1 to 4.
    ''' </summary>
    Public Sub New()
        Const sMyDescription As String = "After the stop level is violated we 'sleep' for a period of time and check the stop again."
        Dim sLineDescriptions(0) As String
        Dim anLineColor(0) As Color
        Dim alLineStyle(0) As enuLineStyle
        Dim anLineWidth(0) As Short
        Dim sParamDescriptions(0) As String
        Dim alParamTypes(0) As enuParamType
        Dim afParams(0) As Single
        Dim afIncrement(0) As Single
        Dim afStop(0) As Single
        Dim afStart(0) As Single
        Dim afMax(0) As Single
        Dim afMin(0) As Single
        Dim abDefault(0) As Boolean
        Dim abHide(0) As Boolean

        InitializeStop(False, _
            True, _
            enuPriceUnit.enuPriceUnitPoints, _
            enuTerm.enuTermShort, _
            True, _
            True, _
            False, _
            INSStops.enuEntryCalcOptions.enuOpen, _
            False)

        InitializeDescription("Guppy Fixed CBL Stop", "G-FCBL", sMyDescription)

        sLineDescriptions(0) = "Active Stop Level"
        anLineColor(0) = Color.Red
        alLineStyle(0) = enuLineStyle.enuLineStyleSolid
        anLineWidth(0) = 1

        InitializeDisplaySettings(1, sLineDescriptions, anLineColor, alLineStyle, anLineWidth)

        sParamDescriptions(0) = "Count"
        alParamTypes(0) = enuParamType.enuParamTypeInteger
        afParams(0) = 3
        afIncrement(0) = 1
        afStop(0) = 4
        afStart(0) = 1
        afMax(0) = 4
        afMin(0) = 1
        abDefault(0) = False
        abHide(0) = False

        InitializeParameters(1, sParamDescriptions, alParamTypes, afParams)
        InitializeParameterDisplaySettings(afIncrement, afStop, abHide)
        InitializeOptimization(afStart, afMax, afMin, abDefault)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "Guppy Fixed CBL Stop"
        End Get
    End Property

    Private Sub InitCBL(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal bLong As Boolean, ByRef afCBLevel() As Single)
        Dim nCount As Integer

        nCount = Me.ParameterValue(0)

    End Sub

    ''' <summary>
    ''' Sets the stop once, from the countback of the entry bar, and never moves it. It scans from
    ''' the bar after entry up to the incoming tExitInfo.nExitBar. The first breach replaces
    ''' nExitBar and sets a fixed-loss exit. With no breach, nExitBar is left as given. If the
    ''' countback call fails, tExitInfo is not changed at all.
    ''' </summary>
    Public Overrides Sub CalculateExit( _
                            ByVal bLong As Boolean, _
                            ByVal oDP As CNSDPBase, _
                            ByVal oIndicators As CIndicatorLibBase, _
                            ByVal lEntryRec As Integer, _
                            ByVal fEntryPrice As Single, _
                            ByVal bCloseThruStop As Boolean, _
                            ByVal anLongAdvisor() As Short, _
                            ByVal anShortAdvisor() As Short, _
                            ByRef tExitInfo As INSStops.TypeExitInfo)

        Dim afPrice(oDP.NumRec - 1) As Single
        Dim afH() As Single
        Dim afL() As Single
        Dim nEndRec As Integer
        Dim nCurRec As Integer
        Dim afH2() As Single
        Dim afL2() As Single

        ' bCloseThruStop picks the series tested against the stop: with closes only, a close has
        ' to reach the level. mbUseClosePrice separately picks the series the countback level is
        ' computed from.
        If bCloseThruStop Then
            afH = oDP.ArrClose
            afL = oDP.ArrClose
        Else
            afH = oDP.ArrHigh
            afL = oDP.ArrLow
        End If

        If mbUseClosePrice Then
            afH2 = oDP.ArrClose
            afL2 = oDP.ArrClose
        Else
            afH2 = oDP.ArrHigh
            afL2 = oDP.ArrLow
        End If

        If bLong Then
            ' A start of lEntryRec with a length of 1 computes only the entry bar's level. Only
            ' afPrice(lEntryRec) is read. Long stops use the low side.
            If Not CGuppyCBL.CalculateCountback(lEntryRec, 1, afL2, ParameterValue(0), False, afPrice) Then Exit Sub
            ' The level is rounded to the tick size. Current and next are set equal because this
            ' stop does not trail.
            tExitInfo.fCurrentLossLevel = RoundLevel(afPrice(lEntryRec), oDP.TickSize)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
            tExitInfo.bActive = True

            nEndRec = tExitInfo.nExitBar
            For nCurRec = lEntryRec + 1 To nEndRec
                ' A touch counts as a breach: with a stop of 49.50, a low of exactly 49.50 exits
                ' on that bar.
                If afL(nCurRec) <= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = nCurRec
                    tExitInfo.nSigExit = enuStops.enuStopFixedLoss
                    Exit Sub
                End If
            Next

        Else
            ' Short stops use the high side of the countback, computed for the entry bar only.
            If Not CGuppyCBL.CalculateCountback(lEntryRec, 1, afH2, ParameterValue(0), True, afPrice) Then Exit Sub
            tExitInfo.fCurrentLossLevel = RoundLevel(afPrice(lEntryRec), oDP.TickSize)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
            tExitInfo.bActive = True

            nEndRec = tExitInfo.nExitBar
            For nCurRec = lEntryRec + 1 To nEndRec
                ' For shorts, a high at or above the level exits. The stop stays fixed for the
                ' whole trade.
                If afH(nCurRec) >= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = nCurRec
                    tExitInfo.nSigExit = enuStops.enuStopFixedLoss
                    Exit Sub
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Draws one horizontal line per trade, at the rounded countback level of its entry bar, from
    ''' the entry to the exit. Levels are precomputed for the whole series so each trade just
    ''' indexes them. Only mbUseClosePrice affects the level, matching the level source in
    ''' CalculateExit.
    ''' </summary>
    Public Overrides Sub Plot( _
                            ByVal oDP As CNSDPBase, _
                            ByVal oSignals As CSignalsBase, _
                            ByVal oIndicators As CIndicatorLibBase, _
                            ByVal oPlot As CSystemPlotBase, _
                            ByVal anLongAdvisor() As Short, _
                            ByVal anShortAdvisor() As Short)

        Dim afCBH(oDP.NumRec - 1) As Single
        Dim afCBL(oDP.NumRec - 1) As Single
        Dim nStartRec As Integer
        Dim nEndRec As Integer
        Dim bLong As Boolean
        Dim afH() As Single
        Dim afL() As Single
        Dim fStopPrice As Single
        Dim nExitQuantity As Integer
        Dim nTradeIndex As Integer
        Dim fPrice As Single
        Dim bFound As Boolean

        If oDP.NumRec <= 0 Then Exit Sub
        If mbUseClosePrice Then
            afH = oDP.ArrClose
            afL = oDP.ArrClose
        Else
            afH = oDP.ArrHigh
            afL = oDP.ArrLow
        End If

        ' The Boolean results of these calls are not checked, so a failed call leaves zeros in the
        ' array.
        CGuppyCBL.CalculateCountback(0, oDP.NumRec, afH, ParameterValue(0), True, afCBH)
        CGuppyCBL.CalculateCountback(0, oDP.NumRec, afL, ParameterValue(0), False, afCBL)

        ' The first call starts from trade 0. Each later call passes back the nTradeIndex it
        ' returned, so the trades are walked in order until GetNextTrade returns False.
        bFound = oSignals.GetNextTrade(0, nStartRec, nEndRec, nTradeIndex, nExitQuantity, fPrice, bLong)
        While bFound

            ' Long trades read the low-side array and shorts the high side, rounded exactly as in
            ' CalculateExit so the drawn level equals the tested one.
            If bLong Then fStopPrice = RoundLevel(afCBL(nStartRec), oDP.TickSize) Else fStopPrice = RoundLevel(afCBH(nStartRec), oDP.TickSize)
            oPlot.PlotPriceLine(nStartRec, fStopPrice, nEndRec, fStopPrice, manLineColor(0), manLineStyle(0), manLineWidth(0))

            bFound = oSignals.GetNextTrade(nTradeIndex, nStartRec, nEndRec, nTradeIndex, nExitQuantity, fPrice, bLong)
        End While

    End Sub

End Class

Public Class CGuppyTVLStop
    Inherits CStopBase

    ''' <summary>
    ''' Registers a trailing stop with two display lines: index 0, red solid, for the active stop,
    ''' and index 1, gray dash, for the inactive level. These are the style indexes PlotPolyLine
    ''' records. The two periods are for the fast and slow exponential averages.
    ''' </summary>
    Public Sub New()

        Const sMyDescription As String = "After the stop level is violated we 'sleep' for a period of time and check the stop again."
        Dim sLineDescriptions(1) As String
        Dim anLineColor(1) As Color
        Dim alLineStyle(1) As enuLineStyle
        Dim anLineWidth(1) As Short
        Dim sParamDescriptions(1) As String
        Dim alParamTypes(2) As enuParamType
        Dim afParams(1) As Single
        Dim afIncrement(1) As Single
        Dim afStop(1) As Single
        Dim afStart(1) As Single
        Dim afMax(1) As Single
        Dim afMin(1) As Single
        Dim abDefault(1) As Boolean
        Dim abHide(1) As Boolean

        InitializeStop(False, _
           True, _
           enuPriceUnit.enuPriceUnitPoints, _
           enuTerm.enuTermShort, _
           True, _
           True, _
           False, _
           INSStops.enuEntryCalcOptions.enuOpen, _
           False)

        InitializeDescription("Guppy Trend Volatility Line Stop", "G-TVLS", sMyDescription)

        sLineDescriptions(0) = "Active Stop Level"
        anLineColor(0) = Color.Red
        alLineStyle(0) = enuLineStyle.enuLineStyleSolid
        anLineWidth(0) = 1

        sLineDescriptions(1) = "Inactive Stop Level"
        anLineColor(1) = Color.Gray
        alLineStyle(1) = enuLineStyle.enuLineStyleDash
        anLineWidth(1) = 1

        InitializeDisplaySettings(2, sLineDescriptions, anLineColor, alLineStyle, anLineWidth)

        sParamDescriptions(0) = "Short Periods"
        sParamDescriptions(1) = "Long Periods"
        alParamTypes(0) = enuParamType.enuParamTypeInteger
        alParamTypes(1) = enuParamType.enuParamTypeInteger
        alParamTypes(2) = enuParamType.enuParamTypeInteger
        afParams(0) = 30
        afParams(1) = 60
        afIncrement(0) = 1
        afIncrement(1) = 2
        afStop(0) = 250
        afStop(1) = 250
        afStart(0) = 1
        afStart(1) = 1
        afMax(0) = 250
        afMax(1) = 250
        afMin(0) = 5
        afMin(1) = 5
        abDefault(0) = False
        abDefault(1) = False
        abHide(0) = False
        abHide(1) = False

        ' The parameter count is taken from the description array, which has two entries.
        InitializeParameters(sParamDescriptions.Length, sParamDescriptions, alParamTypes, afParams)
        InitializeParameterDisplaySettings(afIncrement, afStop, abHide)
        InitializeOptimization(afStart, afMax, afMin, abDefault)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "Guppy Trailing CBL Stop."
        End Get
    End Property

    ''' <summary>
    ''' Starts the stop at the entry price and inactive, so no exit can happen until it trails. On
    ''' each later bar, the level set on the previous bar becomes current, a breach is tested only
    ''' while active, and then the next level may move to the fast average. An exit replaces
    ''' nExitBar. Otherwise the last bar keeps its incoming value.
    ''' </summary>
    Public Overrides Sub CalculateExit( _
                            ByVal bLong As Boolean, _
                            ByVal oDP As CNSDPBase, _
                            ByVal oIndicators As CIndicatorLibBase, _
                            ByVal lEntryRec As Integer, _
                            ByVal fEntryPrice As Single, _
                            ByVal bCloseThruStop As Boolean, _
                            ByVal anLongAdvisor() As Short, _
                            ByVal anShortAdvisor() As Short, _
                            ByRef tExitInfo As INSStops.TypeExitInfo)

        Dim nFastRec As Integer
        Dim nSlowRec As Integer
        Dim afFastEMA(tExitInfo.nExitBar + 1) As Single
        Dim afSlowEMA(tExitInfo.nExitBar + 1) As Single
        Dim afH() As Single
        Dim afL() As Single
        Dim afH2() As Single
        Dim afL2() As Single
        Dim nEndRec As Integer
        Dim nCurRec As Integer

        ' Each average starts twice its period, plus one bar, before entry, so it has settled by
        ' the entry bar. For example, entry 100 with period 30 starts at bar 39, clamped to 0 near
        ' the start of data.
        nFastRec = Math.Max(0, lEntryRec - (2 * CInt(Me.ParameterValue(0))) - 1)
        nSlowRec = Math.Max(0, lEntryRec - (2 * CInt(Me.ParameterValue(1))) - 1)

        ' The count runs from the start bar through nExitBar inclusive. If either average fails,
        ' the sub exits before touching tExitInfo.
        If Not oIndicators.indExpMovAvg(nFastRec, tExitInfo.nExitBar - nFastRec + 1, oDP.ArrClose, Me.ParameterValue(0), afFastEMA) Then Exit Sub
        If Not oIndicators.indExpMovAvg(nSlowRec, tExitInfo.nExitBar - nSlowRec + 1, oDP.ArrClose, Me.ParameterValue(1), afSlowEMA) Then Exit Sub

        ' As in the fixed stop, bCloseThruStop picks the series tested for a breach, and
        ' mbUseClosePrice picks the level source.
        If bCloseThruStop Then
            afH = oDP.ArrClose
            afL = oDP.ArrClose
        Else
            afH = oDP.ArrHigh
            afL = oDP.ArrLow
        End If

        If mbUseClosePrice Then
            afH2 = oDP.ArrClose
            afL2 = oDP.ArrClose
        Else
            afH2 = oDP.ArrHigh
            afL2 = oDP.ArrLow
        End If

        ' bActive False means the entry price is only a placeholder and cannot trigger an exit.
        tExitInfo.fCurrentLossLevel = fEntryPrice
        tExitInfo.fNextLossLevel = fEntryPrice
        tExitInfo.bActive = False

        If bLong Then

            nEndRec = tExitInfo.nExitBar
            For nCurRec = lEntryRec + 1 To nEndRec
                ' Promoting the next level first means a level set on bar x is tested from bar x+1
                ' onward.
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                If afL(nCurRec) <= tExitInfo.fCurrentLossLevel And tExitInfo.bActive Then
                    tExitInfo.nExitBar = nCurRec
                    tExitInfo.nSigExit = enuStops.enuStopFixedLoss
                    Exit Sub
                End If
                ' Both statements after Then run only when the test holds. The new level is the
                ' fast average, which is above the slow one, which is above the current level, so
                ' before rounding the stop only rises. Example: entry 50 and a bar with fast 52
                ' and slow 51 set the next level to 52 and activate it, and a later low of 51.8
                ' then exits.
                If afFastEMA(nCurRec) > afSlowEMA(nCurRec) And afSlowEMA(nCurRec) > tExitInfo.fCurrentLossLevel Then tExitInfo.fNextLossLevel = RoundLevel(afFastEMA(nCurRec), oDP.TickSize) : tExitInfo.bActive = True
            Next

        Else

            nEndRec = tExitInfo.nExitBar
            For nCurRec = lEntryRec + 1 To nEndRec
                ' The short side mirrors the long loop: the previous bar's level becomes current
                ' before the breach test.
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                If afH(nCurRec) >= tExitInfo.fCurrentLossLevel And tExitInfo.bActive Then
                    tExitInfo.nExitBar = nCurRec
                    tExitInfo.nSigExit = enuStops.enuStopFixedLoss
                    Exit Sub
                End If
                ' For shorts the level is set only when fast is below slow and slow is below the
                ' current level, so before rounding it only falls.
                If afFastEMA(nCurRec) < afSlowEMA(nCurRec) And afSlowEMA(nCurRec) < tExitInfo.fCurrentLossLevel Then tExitInfo.fNextLossLevel = RoundLevel(afFastEMA(nCurRec), oDP.TickSize) : tExitInfo.bActive = True
            Next

        End If

    End Sub

    ''' <summary>
    ''' Replays the trailing rule for each trade on averages over the whole series. The inactive
    ''' stretch is written into afLossLevel and the active stretch into afStopLevel. Each stretch
    ''' becomes a polyline, and all of them are drawn in one call at the end.
    ''' </summary>
    Public Overrides Sub Plot( _
                         ByVal oDP As CNSDPBase, _
                         ByVal oSignals As CSignalsBase, _
                         ByVal oIndicators As CIndicatorLibBase, _
                         ByVal oPlot As CSystemPlotBase, _
                         ByVal anLongAdvisor() As Short, _
                         ByVal anShortAdvisor() As Short)

        Dim afFastEMA(oDP.NumRec - 1) As Single
        Dim afSlowEMA(oDP.NumRec - 1) As Single
        Dim afStopLevel(oDP.NumRec - 1) As Single
        Dim afLossLevel(oDP.NumRec - 1) As Single
        Dim nStartRec As Integer
        Dim nEndRec As Integer
        Dim bLong As Boolean
        Dim nExitQuantity As Integer
        Dim nTradeIndex As Integer
        Dim fPrice As Single
        Dim x As Integer
        Dim lMaxLineSegments As Integer
        Dim bActive As Boolean
        Dim nPrevBar As Integer
        Dim afH() As Single
        Dim afL() As Single
        Dim fCurrentStopLevel As Single
        Dim fCurrentLossLevel As Single
        Dim afX()() As Single
        Dim afY()() As Single
        Dim anNumPoints() As Integer
        Dim anStyleIndex() As Short
        Dim bFound As Boolean

        ' Each average is computed once, from bar 0 over every bar, and shared by all trades.
        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, ParameterValue(0), afFastEMA) Then Exit Sub
        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, ParameterValue(1), afSlowEMA) Then Exit Sub

        If oDP.NumRec <= 0 Then Exit Sub

        If mbUseClosePrice Then
            afH = oDP.ArrClose
            afL = oDP.ArrClose
        Else
            afH = oDP.ArrHigh
            afL = oDP.ArrLow
        End If

        bFound = oSignals.GetNextTrade(0, nStartRec, nEndRec, nTradeIndex, nExitQuantity, fPrice, bLong)
        While bFound

            ' Each trade restarts at its entry price, inactive. nPrevBar 0 marks that it has not
            ' activated yet.
            fCurrentStopLevel = fPrice
            fCurrentLossLevel = fPrice
            bActive = False
            nPrevBar = 0
            afLossLevel(nStartRec) = fCurrentStopLevel

            If bLong Then

                For x = nStartRec + 1 To nEndRec
                    fCurrentStopLevel = fCurrentLossLevel
                    ' VB fixes the upper bound when the loop starts, so the loop is left
                    ' explicitly; nEndRec ends the plotted active segment at the breach bar.
                    If afL(x) <= fCurrentStopLevel And bActive Then nEndRec = x : afStopLevel(x) = fCurrentStopLevel : Exit For
                    ' Same activation and trailing test as CalculateExit for the long side.
                    If afFastEMA(x) > afSlowEMA(x) And afSlowEMA(x) > fCurrentStopLevel Then
                        fCurrentLossLevel = RoundLevel(afFastEMA(x), oDP.TickSize)
                        ' The activation bar also gets the current level in afLossLevel, so the
                        ' inactive and active segments join at nPrevBar.
                        If Not bActive Then bActive = True : nPrevBar = x : afLossLevel(x) = fCurrentStopLevel
                    End If
                    If bActive Then
                        afStopLevel(x) = fCurrentStopLevel
                    Else
                        afLossLevel(x) = fCurrentStopLevel
                    End If
                Next

            Else

                For x = nStartRec + 1 To nEndRec
                    fCurrentStopLevel = fCurrentLossLevel
                    ' As on the long side, the loop is left at the first breach and the new
                    ' nEndRec ends the plotted segment there.
                    If afH(x) >= fCurrentStopLevel And bActive Then nEndRec = x : afStopLevel(x) = fCurrentStopLevel : Exit For
                    ' Mirrored test for short trades: the fast average must be below the slow, and
                    ' the slow below the current level.
                    If afFastEMA(x) < afSlowEMA(x) And afSlowEMA(x) < fCurrentStopLevel Then
                        fCurrentLossLevel = RoundLevel(afFastEMA(x), oDP.TickSize)
                        ' As on the long side, the two segments meet at the activation bar.
                        If Not bActive Then bActive = True : nPrevBar = x : afLossLevel(x) = fCurrentStopLevel
                    End If
                    If bActive Then
                        afStopLevel(x) = fCurrentStopLevel
                    Else
                        afLossLevel(x) = fCurrentStopLevel
                    End If
                Next

            End If

            ' A trade that never activated draws its whole span as inactive. The active call then
            ' gets a one-point range and PlotPolyLine skips it.
            If nPrevBar = 0 Then nPrevBar = nEndRec

            ' Style 1 is the gray dashed inactive line, and style 0 below is the red active one.
            PlotPolyLine(nStartRec, nPrevBar, afLossLevel, 1, afX, afY, anNumPoints, anStyleIndex, lMaxLineSegments)
            If nPrevBar > 0 Then PlotPolyLine(nPrevBar, nEndRec, afStopLevel, 0, afX, afY, anNumPoints, anStyleIndex, lMaxLineSegments)

            bFound = oSignals.GetNextTrade(nTradeIndex, nStartRec, nEndRec, nTradeIndex, nExitQuantity, fPrice, bLong)
        End While

        ' The collected segments are drawn together over the full bar range, using the colors and
        ' styles from the constructor.
        PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, lMaxLineSegments, manLineColor, manLineStyle, manLineWidth)

    End Sub

    ''' <summary>
    ''' Appends one segment to the caller's jagged arrays at slot nNumLines. The x values are bar
    ''' indexes and the y values are taken from afValues. Capacity grows in steps of 8 slots. The
    ''' arrays are ByRef so growth and the incremented count reach the caller, which must start
    ''' nNumLines at 0.
    ''' </summary>
    Public Sub PlotPolyLine(ByVal nStartRec As Integer, _
                                ByVal nEndRec As Integer, _
                                ByVal afValues() As Single, _
                                ByVal nStyleIndex As Short, _
                                ByRef afX()() As Single, _
                                ByRef afY()() As Single, _
                                ByRef anNumPoints() As Integer, _
                                ByRef anStyleIndex() As Short, _
                                ByRef nNumLines As Integer)

        Dim nCount As Integer
        Dim i As Integer
        Dim lSize As Integer

        nCount = nEndRec - nStartRec + 1

        ' A segment needs at least two points to draw, so a one-bar range (nEndRec equal to
        ' nStartRec) is dropped.
        If nCount <= 1 Then Exit Sub

        ' Before the first segment the arrays may not exist yet, so capacity is taken as 0 instead
        ' of reading Length.
        If nNumLines = 0 Then lSize = 0 Else lSize = anNumPoints.Length

        ' Example: with 8 slots full, nNumLines 8 gives 9 > 8 and grows every array to 16 slots.
        ' Preserve keeps the existing segments.
        If (nNumLines + 1 > lSize) Then

            lSize = lSize + 8
            ReDim Preserve afX(lSize - 1)
            ReDim Preserve afY(lSize - 1)
            ReDim Preserve anNumPoints(lSize - 1)
            ReDim Preserve anStyleIndex(lSize - 1)

        End If

        ' ReDim Preserve on one element allocates that slot's own point array with nCount entries.
        ReDim Preserve afX(nNumLines)(nCount - 1)
        ReDim Preserve afY(nNumLines)(nCount - 1)

        For i = 0 To nCount - 1
            afX(nNumLines)(i) = nStartRec + i
            afY(nNumLines)(i) = afValues(nStartRec + i)
        Next

        ' The point count and style index are stored in the same slot as the points. Only then is
        ' the count advanced.
        anNumPoints(nNumLines) = nCount
        anStyleIndex(nNumLines) = nStyleIndex
        nNumLines = nNumLines + 1

    End Sub

    ''' <summary>
    ''' Turns the jagged per-segment arrays into the two-dimensional arrays that
    ''' oPlot.PlotPriceMultiPolyLine takes. Rows are segments and columns are points, and cells past
    ''' a segment's point count stay 0. Drawing nothing is the result when no segment was recorded.
    ''' </summary>
    Public Sub PlotPriceMultiPolyLine(ByVal oPlot As CSystemPlotBase, _
                                        ByVal nStartRec As Integer, _
                                        ByVal nEndRec As Integer, _
                                        ByVal afX()() As Single, _
                                        ByVal afY()() As Single, _
                                        ByVal anNumPoints() As Integer, _
                                        ByVal anStyleIndex() As Short, _
                                        ByVal nNumLines As Integer, _
                                        ByVal anLineColor() As Integer, _
                                        ByVal anLineStyle() As enuLineStyle, _
                                        ByVal anLineWidth() As Short)

        Dim nCurLine As Integer
        Dim afXout(,) As Single
        Dim afYout(,) As Single
        Dim anPointCount() As Integer
        Dim nMaxPoints As Integer = -1
        Dim nCurPoint As Integer

        If nNumLines = 0 Then Exit Sub

        'Determine the maximum number of points in any line segment.
        For nCurLine = 0 To nNumLines - 1
            If anNumPoints(nCurLine) > nMaxPoints Then nMaxPoints = anNumPoints(nCurLine)
        Next

        'Allocate the two-dimensional subpoint arrays to be of size nNumLines x nMaxPoints
        ReDim afXout(nNumLines, nMaxPoints)
        ReDim afYout(nNumLines, nMaxPoints)

        'Populate these output arrays with the values in the input arrays.
        For nCurLine = 0 To nNumLines - 1
            For nCurPoint = 0 To anNumPoints(nCurLine) - 1
                afXout(nCurLine, nCurPoint) = afX(nCurLine)(nCurPoint)
                afYout(nCurLine, nCurPoint) = afY(nCurLine)(nCurPoint)
            Next
        Next

        ' Capacity grew in steps of 8, so the count and style arrays are trimmed to nNumLines
        ' entries before they are handed on.
        ReDim Preserve anPointCount(nNumLines - 1)
        ReDim Preserve anNumPoints(nNumLines - 1)
        ReDim Preserve anStyleIndex(nNumLines - 1)
        oPlot.PlotPriceMultiPolyLine(afXout, afYout, anPointCount, anNumPoints, anStyleIndex, nNumLines, anLineColor, anLineStyle, anLineWidth)

    End Sub

End Class
