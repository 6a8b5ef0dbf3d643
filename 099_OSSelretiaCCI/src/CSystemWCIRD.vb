' Generates long and short signals from a zigzag traced over the CCI, based on the shape of the
' last few confirmed CCI highs and lows. CreatePlot and CreateSignals both hand their parameter
' values to the shared RunSignals, and only CreatePlot asks for drawing. RunSignals first computes
' the CCI and zeroes the warmup span. It then seeds a trend from the first two settled values and
' walks the bars once. On each bar it tests the signal patterns against pivots confirmed on
' earlier bars, and only after that extends the current leg or confirms a reversal. The trend, the
' running extreme, the three high and three low pivot slots and the two arming flags all live
' inside that one walk.
Option Strict On

Imports EldeLin
Imports System.Drawing

Public Class CSystemWCIRD
    Inherits CSystemBase

    'constructor
    Public Sub New()

        ' call parent first
        ' system type, system name, system description
        '**********************************************************************************
        InitializeSystem( _
                enuSystemClass.enuSystemClassDivergence _
            )

        InitializeDescription( _
        "Selretia RD", _
        "WCI-RD", _
        "The RD system generates signals( long) when the CCI " & _
        "makes two consecutively lower bumps. " _
        )

        ' plot name, color
        InitializeDisplaySettings( _
            3, _
            New String() {"CCI", "Bullish RD", "Bearish RD"}, _
            New Color() {Color.Black, Color.Green, Color.Red}, _
            New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}, _
            New Int16() {1, 1, 1} _
        )

        ' number of input parameters
        ' parameter name, parameter type, parameter default value
        '**********************************************************************************
        InitializeParameters( _
            6, _
            New String() {"CCI Periods", "Pivot Sensitivity", "Exit Magnitude", "Inner Threshold", "Origin Threshold", "Lookback"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {14, 30, 10, 50, 120, 15} _
        )

        ' parameter display properties
        ' parameter minimum display value, parameter maximum display value,
        '**********************************************************************************
        InitializeParameterDisplaySettings( _
            New Single() {2, 10, 2, 0, 1, 5}, _
            New Single() {100, 300, 100, 100, 300, 30} _
        )

        ' optimization properties
        ' parameter start optimize value,  parameter step optimize value, parameter stop optimize value, optimize parameter 
        '**********************************************************************************
        InitializeOptimization( _
            New Single() {2, 2, 2, 2, 2, 2}, _
            New Single() {100, 300, 100, 100, 300, 30}, _
            New Single() {1, 1, 1, 1, 1, 1}, _
            New Boolean() {False, False, False, False, False, False} _
        )

    End Sub

    ' create signals, can be used for plotting and as well as build systems
    '****************************************************************************************************************************************
    Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Covers every record from 0 to NumRec - 1 with drawing on. Parameters are mapped by
        ' index: 0 CCI periods, 1 pivot sensitivity truncated to a whole number, 2 exit magnitude,
        ' 3 inner threshold, 4 origin threshold, 5 lookback. In RunSignals the origin threshold
        ' comes after oDP, so the argument order has to follow that signature rather than the
        ' parameter indexes.
        RunSignals( _
            0, oDP.NumRec - 1, _
            CType(ParameterValue(0), Int32), _
            CType(ParameterValue(1), Int32), _
            CType(ParameterValue(2), Int32), _
            CType(ParameterValue(3), Int32), _
            oDP, _
            ParameterValue(4), _
            CType(ParameterValue(5), Int32), _
            oSignals, _
            oIndicators, _
            oPlot, _
            True, _
            manLineColor, manLineStyle, manLineWidth _
        )
    End Sub

    ' create signals, pure system for building
    '****************************************************************************************************************************************
    Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        ' Uses the same parameter mapping over the caller's record range. Drawing stays off, which
        ' is why oPlot can be Nothing: RunSignals only touches oPlot inside the bPlot branches.
        RunSignals( _
            nStartRec, nEndRec, _
            CType(ParameterValue(0), Int32), _
            CType(ParameterValue(1), Int32), _
            CType(ParameterValue(2), Int32), _
            CType(ParameterValue(3), Int32), _
            oDP, _
            ParameterValue(4), _
            CType(ParameterValue(5), Int32), _
            oSignals, oIndicators, Nothing, False, _
            manLineColor, manLineStyle, manLineWidth _
        )
    End Sub

    Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        ' Reports the largest CCI period value the caller passes, so a maximum of 100 gives 100.
        ' RunSignals skips its own span of twice the period count after nStartRec.
        WarmupPeriod = CType(afMaxParam(0), Int32)
    End Function

    '*********************************************************************************************
    Private Shared Sub RunSignals( _
                ByVal nStartRec As Int32, _
                ByVal nEndRec As Int32, _
                ByVal nCCIPeriods As Int32, _
                ByVal nPivotSense As Int32, _
                ByVal fExitMagnitude As Single, _
                ByVal fInnerThreshold As Single, _
                ByVal oDP As CNSDPBase, _
                ByVal fOriginThreshold As Single, _
                ByVal nLookback As Int32, _
                ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase, _
                ByVal oPlot As CSystemPlotBase, _
                ByVal bPlot As Boolean, _
                ByVal anColor() As Int32, _
                ByVal anStyle() As enuLineStyle, _
                ByVal anWidth() As Int16 _
            )

        ' Filled by indCCI and then read by absolute record number, from index 0 up to nEndRec.
        Dim fCCI() As Single

        ' bArmedBull starts False and becomes True only when a down leg sets a new low. Both
        ' long-side tests require it, and either long signal clears it, so no second long fires
        ' until a later down leg makes a fresh low. bArmedBear works the same way for new highs in
        ' an up leg and for the short side.
        Dim bArmedBull As Boolean
        Dim bArmedBear As Boolean
        ' Both of these are short-side tests and are recomputed on every bar.
        Dim bFirstBullCCI As Boolean
        Dim bFirstBearCCI As Boolean

        ' plotting arrays
        Dim afNaN() As Single = New Single(nEndRec) {}
        ' Both plot buffers cover records 0 to nEndRec. They are prefilled below and passed to
        ' every drawing call.
        Dim afYClip() As Single = New Single(nEndRec) {}

        ' values for ZigZag
        Dim fHighSlot0 As Single = -300
        ' Slot0 holds the most recent confirmed high and slot1 the one before it. Each
        ' confirmation shifts them down one place, so slot2 receives the older slot1. Highs start
        ' at -300 and lows at 300, so unfilled slots never pass the threshold tests.
        Dim fHighSlot1 As Single = -300
        Dim fHighSlot2 As Single = -300

        Dim fLowSlot0 As Single = 300
        Dim fLowSlot1 As Single = 300
        Dim fLowSlot2 As Single = 300

        ' Holds the extreme of the leg in progress: the highest CCI since the trend turned up, or
        ' the lowest since it turned down. nZigZag is the record where that extreme occurred.
        Dim fZigZagValue As Single

        ' vrbls for ZigZag lines
        Dim nZigZagHighSlot0 As Integer = 0
        Dim nZigZagHighSlot1 As Integer = 0
        Dim nZigZagHighSlot2 As Integer = 0

        Dim nZigZagLowSlot0 As Integer = 0
        Dim nZigZagLowSlot1 As Integer = 0
        Dim nZigZagLowSlot2 As Integer = 0

        Dim nZigZag As Integer

        ' trend
        ' 1 = up
        '-1 = down
        Dim nTrend As Int32

        '*********************************************************************************************
        Dim j As Int32

        ' Both flags lead to long signals and are recomputed on every bar.
        Dim bBullSignal As Boolean
        Dim bBearSignal As Boolean


        ' StartRec to NumRec array size
        Dim nArraySize As Int32 = nEndRec - nStartRec + 1

        ' a warmup loop to prefill the indicator array before warmup and to initialize indicators
        '*********************************************************************************************
        Dim nTotalWarmupPeriod As Int32 = nStartRec + 2 * nCCIPeriods
        ' Example: with nStartRec 0 and 14 periods the loop starts at 28, so a range ending at or
        ' before record 28 produces nothing. For any positive period count the loop's j - 1 reads
        ' stay inside the array.
        If (nTotalWarmupPeriod >= nEndRec) Then
            Exit Sub
        End If

        ' run indicator before main to save time
        '*********************************************************************************************
        If (False = oIndicators.indCCI( _
            nStartRec, nArraySize, _
            oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), _
            nCCIPeriods, _
            fCCI _
            )) Then

            ' If the indicator fails, no signals are added and nothing is drawn.
            Exit Sub

        End If

        ' clear the indicator values inside the warmup period
        For j = 0 To nTotalWarmupPeriod - 1
            ' Zeroing starts at record 0, not nStartRec, so every record before the loop start
            ' reads as 0. This includes the value the seeding step below compares against.
            fCCI(j) = 0
        Next j

        ' prefill plot arrays here so the purely for loop wont do nothing
        For j = 0 To nEndRec
            ' The fill values match the ±300 range that the CCI is clipped to before plotting.
            afNaN(j) = 300
            afYClip(j) = -300
        Next j

        'Get first Signal
        If fCCI(nTotalWarmupPeriod) > fCCI(nTotalWarmupPeriod - 1) Then
            'Set the trend and the pivot
            nTrend = 1

            'set the zig low prior to startrec
            nZigZagLowSlot0 = nTotalWarmupPeriod - 1
            ' A rising first value starts an up leg. A low is placed 30 below the previous value
            ' on the previous bar, and the running high starts at the current value. Equal values
            ' take the Else branch and start a down leg instead.
            fLowSlot0 = fCCI(nTotalWarmupPeriod - 1) - 30
            fZigZagValue = fCCI(nTotalWarmupPeriod)
            nZigZag = nTotalWarmupPeriod
        Else
            'Set the trend and the pivot
            nTrend = -1

            'set the zig high prior to startrec
            nZigZagHighSlot0 = nTotalWarmupPeriod - 1
            ' This mirrors the rising case: a high is placed 30 above the previous value and the
            ' running low starts at the current value.
            fHighSlot0 = fCCI(nTotalWarmupPeriod - 1) + 30
            fZigZagValue = fCCI(nTotalWarmupPeriod)
            nZigZag = nTotalWarmupPeriod
        End If

        ' now find buy and sell signals
        '******************************************************************************************
        For j = nTotalWarmupPeriod To nEndRec

            'Current CCI is higher than previous 2 lows
            bBullSignal = ((nTrend = 1) And _
                            (fLowSlot0 < fLowSlot1) And _
                            (fCCI(j) - fExitMagnitude > fLowSlot0) And _
                            (fLowSlot0 > 0 - fInnerThreshold) And (fLowSlot1 > 0 - fInnerThreshold) And _
                            bArmedBull And _
                            (fHighSlot1 > fOriginThreshold) And _
                            (fLowSlot0 < fInnerThreshold) And _
                            (fLowSlot1 < fInnerThreshold) And _
                            (j - nZigZagHighSlot1 < nLookback))

            'Current CCI is lower than current previous 2 highs
            bBearSignal = ((nTrend = -1) And _
                            (fZigZagValue < fLowSlot0) And _
                            (fCCI(j) - fExitMagnitude > fZigZagValue) And _
                            (fZigZagValue > 0 - fInnerThreshold) And _
                            (fLowSlot0 > 0 - fInnerThreshold) And _
                            bArmedBull And _
                            (fHighSlot1 > fOriginThreshold) And _
                            (fLowSlot0 < fInnerThreshold) And _
                            (fZigZagValue < fInnerThreshold) And _
                            (j - nZigZagHighSlot1 < nLookback))

            'Make sure it is seriously the first in a series of bumps by
            'Making sure the current CCI is not lower than previous two lows
            bBullSignal = (bBullSignal And fCCI(j) > fCCI(j - 1)) And (nZigZagHighSlot1 > nTotalWarmupPeriod)
            ' The first long test requires an up trend. Its latest low must sit below the earlier
            ' low, both inside ±inner threshold, with CCI more than the exit magnitude above the
            ' latest low, high slot1 above the origin threshold, and fewer than nLookback bars
            ' since that high. Example with inner 50, origin 120 and exit 10: lows -35 and -20 and
            ' a CCI of -20 pass, since -20 - 10 > -35. The second test uses the running low of a
            ' down leg as the latest low. Both tests also need a rising CCI and a high slot
            ' recorded after the seed bar.
            bBearSignal = (bBearSignal And fCCI(j) > fCCI(j - 1)) And (nZigZagHighSlot0 > nTotalWarmupPeriod)

            ' This mirrors the first long test for shorts. It needs a down trend, a latest high
            ' below the earlier high with both inside ±inner threshold, CCI more than the exit
            ' magnitude under the latest high, low slot1 below minus the origin threshold, fewer
            ' than nLookback bars since that low, and bArmedBear.
            bFirstBullCCI = (nTrend = -1 And _
                            (fHighSlot0 > fHighSlot1) And _
                            (fCCI(j) + fExitMagnitude < fHighSlot0) And _
                            (fHighSlot0 < fInnerThreshold) And _
                            (fHighSlot1 < fInnerThreshold) And _
                            bArmedBear And _
                            (fLowSlot1 < 0 - fOriginThreshold) And _
                            (fHighSlot0 > 0 - fInnerThreshold) And _
                            (fHighSlot1 > 0 - fInnerThreshold) And _
                            (j - nZigZagLowSlot1) < nLookback)

            ' The second short test uses the running high of an unconfirmed up leg as the latest
            ' high and compares it with high slot0.
            bFirstBearCCI = (nTrend = 1 And _
                            (fZigZagValue > fHighSlot0) And _
                            (fCCI(j) + fExitMagnitude < fZigZagValue) And _
                            (fZigZagValue < fInnerThreshold) And _
                            (fHighSlot0 < fInnerThreshold) And _
                            bArmedBear And _
                            (fLowSlot1 < 0 - fOriginThreshold) And _
                            (fHighSlot0 > 0 - fInnerThreshold) And _
                            (fZigZagValue > 0 - fInnerThreshold) And _
                            (j - nZigZagLowSlot1) < nLookback)

            ' Both short tests also need the CCI to be falling on this bar and a low slot recorded
            ' after the seed bar, so the seeded pivot alone never qualifies.
            bFirstBullCCI = (bFirstBullCCI And fCCI(j) < fCCI(j - 1)) And (nZigZagLowSlot1 > nTotalWarmupPeriod)
            bFirstBearCCI = (bFirstBearCCI And fCCI(j) < fCCI(j - 1)) And (nZigZagLowSlot0 > nTotalWarmupPeriod)

            ' set signal
            '**************************************************************************************
            If (bBullSignal) Then
                ' The ElseIf chain adds at most one signal per bar and checks the long tests
                ' first. Clearing the arm flag blocks further longs until a down leg makes a new
                ' low.
                bArmedBull = False
                oSignals.AddSignal(enuSignals.enuSignalsLong, j)
                If (bPlot) Then
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, j, fCCI(j) - 20, enuPCDChartZone.enuChartZonePlot1)
                    ' These four segments trace the pattern backwards from the current bar: latest
                    ' low, high slot0, low slot1, high slot1. They are drawn in the bullish plot's
                    ' color, style and width.
                    oPlot.PlotFullLine(nZigZagLowSlot0, fLowSlot0, j, fCCI(j), anColor(1), anStyle(1), anWidth(1), afYClip, afNaN)
                    oPlot.PlotFullLine(nZigZagHighSlot0, fHighSlot0, nZigZagLowSlot0, fLowSlot0, anColor(1), anStyle(1), anWidth(1), afYClip, afNaN)
                    oPlot.PlotFullLine(nZigZagLowSlot1, fLowSlot1, nZigZagHighSlot0, fHighSlot0, anColor(1), anStyle(1), anWidth(1), afYClip, afNaN)
                    oPlot.PlotFullLine(nZigZagHighSlot1, fHighSlot1, nZigZagLowSlot1, fLowSlot1, anColor(1), anStyle(1), anWidth(1), afYClip, afNaN)
                End If
            ElseIf (bBearSignal) Then
                bArmedBull = False
                ' This branch adds the same long signal as the first test. Here the newest low is
                ' the unconfirmed running low, so the drawing starts from nZigZag.
                oSignals.AddSignal(enuSignals.enuSignalsLong, j)
                If (bPlot) Then
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, j, fCCI(j) - 20, enuPCDChartZone.enuChartZonePlot1)
                    oPlot.PlotFullLine(nZigZag, fZigZagValue, j, fCCI(j), anColor(1), anStyle(1), anWidth(1), afYClip, afNaN)
                    oPlot.PlotFullLine(nZigZagHighSlot0, fHighSlot0, nZigZag, fZigZagValue, anColor(1), anStyle(1), anWidth(1), afYClip, afNaN)
                    oPlot.PlotFullLine(nZigZagLowSlot0, fLowSlot0, nZigZagHighSlot0, fHighSlot0, anColor(1), anStyle(1), anWidth(1), afYClip, afNaN)
                    oPlot.PlotFullLine(nZigZagHighSlot1, fHighSlot1, nZigZagLowSlot0, fLowSlot0, anColor(1), anStyle(1), anWidth(1), afYClip, afNaN)
                End If

            ElseIf (bFirstBullCCI) Then
                ' Clearing the flag blocks further shorts until an up leg sets a new high.
                bArmedBear = False
                oSignals.AddSignal(enuSignals.enuSignalsShort, j)
                If (bPlot) Then
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, j, fCCI(j) + 20, enuPCDChartZone.enuChartZonePlot1)
                    ' This mirrors the long drawing, going from high slot0 back to low slot1, in
                    ' the bearish plot's settings.
                    oPlot.PlotFullLine(nZigZagHighSlot0, fHighSlot0, j, fCCI(j), anColor(2), anStyle(2), anWidth(2), afYClip, afNaN)
                    oPlot.PlotFullLine(nZigZagLowSlot0, fLowSlot0, nZigZagHighSlot0, fHighSlot0, anColor(2), anStyle(2), anWidth(2), afYClip, afNaN)
                    oPlot.PlotFullLine(nZigZagHighSlot1, fHighSlot1, nZigZagLowSlot0, fLowSlot0, anColor(2), anStyle(2), anWidth(2), afYClip, afNaN)
                    oPlot.PlotFullLine(nZigZagLowSlot1, fLowSlot1, nZigZagHighSlot1, fHighSlot1, anColor(2), anStyle(2), anWidth(2), afYClip, afNaN)
                End If
            ElseIf (bFirstBearCCI) Then
                bArmedBear = False
                oSignals.AddSignal(enuSignals.enuSignalsShort, j)
                If (bPlot) Then
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, j, fCCI(j) + 20, enuPCDChartZone.enuChartZonePlot1)
                    ' The newest high here is the unconfirmed running high at nZigZag.
                    oPlot.PlotFullLine(nZigZag, fZigZagValue, j, fCCI(j), anColor(2), anStyle(2), anWidth(2), afYClip, afNaN)
                    oPlot.PlotFullLine(nZigZagLowSlot0, fLowSlot0, nZigZag, fZigZagValue, anColor(2), anStyle(2), anWidth(2), afYClip, afNaN)
                    oPlot.PlotFullLine(nZigZagHighSlot0, fHighSlot0, nZigZagLowSlot0, fLowSlot0, anColor(2), anStyle(2), anWidth(2), afYClip, afNaN)
                    oPlot.PlotFullLine(nZigZagLowSlot1, fLowSlot1, nZigZagHighSlot0, fHighSlot0, anColor(2), anStyle(2), anWidth(2), afYClip, afNaN)
                End If
            End If

            'Check if we need to rearm the bullish trigger or the bearish trigger
            If (nTrend > 0) Then
                'Current bar is breaches pivot level set nPivot to that level and set nPivotShift to that bar
                If (fCCI(j) > fZigZagValue) Then
                    'Set Current High
                    fZigZagValue = fCCI(j)
                    ' The leg update runs after the signal tests, so a pivot confirmed on bar j
                    ' first counts for bar j + 1. Each new high in an up leg re-arms the short
                    ' side.
                    nZigZag = j
                    bArmedBear = True

                    'Breaches with in CCI level space
                ElseIf (fCCI(j) < fZigZagValue - nPivotSense) Then
                    'From slot 2 to slot 3
                    fHighSlot2 = fHighSlot1
                    ' A reversal is confirmed only when the CCI drops more than the pivot
                    ' sensitivity below the running high. Example: with a high of 80 and a
                    ' sensitivity of 30, a value of 45 confirms it but 55 does not. The running
                    ' high is then pushed into slot0 and the older highs shift down.
                    fHighSlot1 = fHighSlot0
                    fHighSlot0 = fZigZagValue

                    nZigZagHighSlot2 = nZigZagHighSlot1
                    nZigZagHighSlot1 = nZigZagHighSlot0
                    nZigZagHighSlot0 = nZigZag

                    ' The trend turns down, and the new leg starts from this bar's value.
                    nTrend = -1

                    'Set the low at this point
                    fZigZagValue = fCCI(j)
                    nZigZag = j
                End If
            ElseIf (nTrend < 0) Then
                'Current bar is breaches pivot level set nPivot to that level and set nPivotShift to that bar
                If (fCCI(j) < fZigZagValue) Then
                    'Set Current Low
                    fZigZagValue = fCCI(j)
                    nZigZag = j
                    ' Each new low in a down leg re-arms the long side.
                    bArmedBull = True

                    'Breaches with in CCI level space
                ElseIf (fCCI(j) > fZigZagValue + nPivotSense) Then
                    ' The mirror case: a rise of more than the sensitivity above the running low
                    ' pushes that low into slot0.
                    fLowSlot2 = fLowSlot1
                    fLowSlot1 = fLowSlot0
                    fLowSlot0 = fZigZagValue

                    nZigZagLowSlot2 = nZigZagLowSlot1
                    nZigZagLowSlot1 = nZigZagLowSlot0
                    nZigZagLowSlot0 = nZigZag

                    ' The trend turns up, and the new leg starts from this bar's value.
                    nTrend = 1

                    'Set the high at this point
                    fZigZagValue = fCCI(j)
                    nZigZag = j
                End If
            End If

        Next j


        ' Only CreatePlot reaches this branch. The signal loop has already finished on unclipped
        ' values.
        If (bPlot) Then

            ' clip plot array here
            ' otherwise pure loop wont do nothing
            For j = 0 To nEndRec
                If (fCCI(j) > 300) Then
                    ' The clipping overwrites fCCI in place, keeping every plotted value inside
                    ' the same ±300 range as the fill buffers.
                    fCCI(j) = 300
                End If

                If (fCCI(j) < -300) Then
                    fCCI(j) = -300
                End If
            Next j

            ' scale plot area
            '**************************************************************************************
            oPlot.PlotFullScaleAuto( _
                       afYClip, _
                       afNaN _
                   )

            ' plot signals
            '**************************************************************************************
            oPlot.PlotFullSignals( _
                CType(oSignals, CSignalsExBase), _
                afYClip, _
                afNaN _
            )

            ' plot indicators
            '**************************************************************************************
            oPlot.PlotFullIndicator(nTotalWarmupPeriod, oDP.NumRec - 1, fCCI, anColor(0), anStyle(0), anWidth(0), afYClip, afNaN)


        End If

    End Sub

End Class
