''' <summary>
''' Generates long and short trading signals from indicator arrays and posts each one twice to an
''' EldeLin.IOTSignals sink: once with Nothing in chart zone Plot1 and once with a value in the
''' price-plot zone. The crossover routines compare two series bar by bar, and
''' TrendSignalsWithBounds watches one series cross zero past a per-bar bound. GenericDivergence and
''' PeakSignalsUsingZigZag walk caller-supplied peak and valley index arrays and can draw connecting
''' lines through IOTSystemPlot. NextPeakValley is a private helper used only by
''' PeakSignalsUsingZigZag. No state is kept between calls beyond the module constants.
''' </summary>
Module modSystemSignals
    Public Const VOLUMELIBRARY As Short = 200

    Public Const VBTRACETXTFILE As String = "VolumeSystems.txt"

    ''' <summary>
    ''' Equals the negative of the largest finite Single; GenericDivergence treats indicator values
    ''' not above it as absent when looking for the first usable bar.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -3.4028234663853E+38

    Public Const DARKRED As Integer = &HFF&
    Public Const BRIGHTRED As Integer = &H80FF&
    Public Const BRIGHTPURPLE As Integer = &HFF60E0
    Public Const GREEN As Integer = &HC000&
    Public Const WHITE As Integer = &HFFFFFF

    ''' <summary>
    ''' Emits a long signal when afData1 moves from at or below afData2 to strictly above it, and a
    ''' short signal for the opposite move. Bars where any of the four compared values is exactly
    ''' zero are skipped, so zero acts as "no data". Example: afData1 = 1.0 then 2.0 and afData2 =
    ''' 1.5 then 1.5 gives 1.0 &lt;= 1.5, then 2.0 &gt; 1.5, so a long signal is posted at n.
    ''' </summary>
    Public Sub CrossoverSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1 As Single(), ByRef afData2 As Single(), ByVal oSignals As EldeLin.IOTSignals)
        ' Starting one past lStartRec keeps n - 1 at or after lStartRec.
        For n As Integer = lStartRec + 1 To lEndRec
            If afData1(n) <> 0.0F AndAlso _
            afData2(n) <> 0.0F AndAlso _
            afData1(n - 1) <> 0.0F AndAlso _
            afData2(n - 1) <> 0.0F Then

                If afData1(n) > afData2(n) AndAlso _
                afData1(n - 1) <= afData2(n - 1) Then
                    ' Each signal is posted twice: with no value in the Plot1 zone, and at
                    ' afData1(n) in the price-plot zone.
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, n, Nothing, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, n, afData1(n), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                ElseIf afData1(n) < afData2(n) AndAlso _
                    afData1(n - 1) >= afData2(n - 1) Then
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, n, Nothing, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, n, afData1(n), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' A crossover only arms a pending direction in nSignal (1 long, 2 short). The signal fires on
    ''' that bar or a later one, once the spread afData1 - afData2 exceeds fBound percent of
    ''' afVol(n). Example: fBound 5 becomes 0.05 and afVol(n) = 20 gives a threshold of 1.0, so a
    ''' spread of 1.2 fires a long signal and 0.8 keeps waiting. Unlike CrossoverSignals, zero
    ''' values are not skipped.
    ''' </summary>
    Public Sub CrossoverSignalsWithBounds( _
                    ByVal lStartRec As Integer, _
                    ByVal lEndRec As Integer, _
                    ByVal fBound As Single, _
                    ByVal afData1 As Single(), _
                    ByVal afData2 As Single(), _
                    ByVal afVol As Single(), _
                    ByVal oSignals As EldeLin.IOTSignals)

        Dim nSignal As Short = 0

        ' fBound arrives as a percentage; it is ByVal, so only the local copy is scaled.
        fBound /= 100.0F

        For n As Integer = lStartRec + 1 To lEndRec

            ' The crossover tests run on every bar, even while a signal is pending, so an opposite
            ' crossover replaces the pending direction before its threshold is reached.
            If afData1(n) > afData2(n) AndAlso _
            afData1(n - 1) <= afData2(n - 1) Then
                nSignal = 1
            ElseIf afData1(n) < afData2(n) AndAlso _
                afData1(n - 1) >= afData2(n - 1) Then
                nSignal = 2
            End If

            If nSignal = 1 Then
                If (afData1(n) - afData2(n)) > (afVol(n) * fBound) Then
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, n, Nothing, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, n, afData1(n), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                    ' Clearing nSignal limits each crossover to at most one signal.
                    nSignal = 0
                End If
            ElseIf nSignal = 2 Then
                If (afData1(n) - afData2(n)) < (-afVol(n) * fBound) Then
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, n, Nothing, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, n, afData1(n), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                    nSignal = 0
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads anPeaks and anValleys as "index of the latest pivot known at this bar, or -1" and
    ''' reacts each time that index changes. A new peak lower on the indicator than the previous
    ''' peak gives a short signal when the pivots are more than lMinDays alTBO units apart, the
    ''' indicator slope is below -fSlopeTolIndic and the price slope is above fSlopeTolClose.
    ''' Valleys mirror this for long signals. Signals are placed at the current bar lStart, not at
    ''' the pivot. The style arrays use slot 0 for the indicator, slot 1 for divergence lines and
    ''' slot 2 for zigzag segments.
    ''' </summary>
    Public Sub GenericDivergence( _
                    ByVal lStartRec As Integer, _
                    ByVal lEndRec As Integer, _
                    ByRef afIndicator As Single(), _
                    ByRef afPrice As Single(), _
                    ByRef alTBO() As Integer, _
                    ByVal fSlopeTolIndic As Single, _
                    ByVal fSlopeTolClose As Single, _
                    ByVal lMinDays As Integer, _
                    ByRef anPeaks() As Integer, _
                    ByRef anValleys() As Integer, _
                    ByVal bPlot As Boolean, _
                    ByRef afMin() As Single, _
                    ByRef afMax() As Single, _
                    ByVal oSignals As EldeLin.IOTSignals, _
                    ByVal oPlot As EldeLin.IOTSystemPlot, _
                    ByVal anLineColor() As Integer, _
                    ByVal anLineStyle() As EldeLin.enuLineStyle, _
                    ByVal anLineWidth() As Short)

        Dim lPeak1 As Integer
        Dim lPeak2 As Integer
        Dim lValley1 As Integer
        Dim lValley2 As Integer
        Dim lStart As Integer

        Dim nValleys As Integer

        Dim fTime As Single
        Dim fPrice As Single

        ' Draws the whole indicator once before any pivot lines, passing afIndicator again for the
        ' last two arguments.
        If bPlot Then
            oPlot.PlotFullIndicator(lStartRec, lEndRec, afIndicator, anLineColor(0), anLineStyle(0), anLineWidth(0), afIndicator, afIndicator)
        End If

        lPeak1 = -1
        lPeak2 = -1
        lValley1 = -1
        lValley2 = -1

        ' nValleys holds only the bar count here. The routine returns when there are no more than
        ' lMinDays bars, because the scan starts lMinDays + 1 past lStartRec.
        nValleys = (lEndRec - lStartRec + 1)

        If nValleys < 1 Then
            Return
        ElseIf nValleys < lMinDays + 1 Then
            Return
        End If

        ' Skips bars whose indicator is not above FLT_FLOOR. If none qualifies, lStart exits as
        ' lEndRec + 1 and the main loop does not run.
        For lStart = lStartRec + lMinDays + 1 To lEndRec
            If CBool(afIndicator(lStart) > modSystemSignals.FLT_FLOOR) Then
                Exit For
            End If
        Next lStart

        ' Seeding lPeak1 and lValley1 from the first usable bar means only pivots that appear
        ' after that bar trigger comparisons.
        If lStart <= lEndRec Then
            lPeak1 = anPeaks(lStart)
            lValley1 = anValleys(lStart)

            If lPeak1 > -1 Then
                lPeak2 = anPeaks(lPeak1)
            End If
            If lValley1 > -1 Then
                lValley2 = anValleys(lValley1)
            End If
        End If

        For lStart = lStart To lEndRec
            If lPeak1 <> anPeaks(lStart) Then
                lPeak2 = lPeak1
                lPeak1 = anPeaks(lStart)
                If lPeak2 >= 0 Then
                    If bPlot Then
                        If lValley1 >= 0 Then
                            ' Endpoints outside ±1e20 are not drawn, so extreme marker values stay
                            ' out of the zigzag line.
                            If afIndicator(lValley1) > -1.0E+20! AndAlso _
                            afIndicator(lValley1) < 1.0E+20! AndAlso _
                            afIndicator(lPeak1) > -1.0E+20! AndAlso _
                            afIndicator(lPeak1) < 1.0E+20! Then
                                oPlot.PlotFullLine(lValley1, afIndicator(lValley1), lPeak1, afIndicator(lPeak1), anLineColor(2), anLineStyle(2), anLineWidth(2), afMin, afMax)
                            End If
                        End If
                    End If
                    ' Example: peaks at alTBO 10 and 30 with lMinDays 5, indicator 80 then 70,
                    ' price 50 then 54. Then fTime = (70 - 80) / 20 = -0.5 and fPrice = 4 / 20 =
                    ' 0.2. With both tolerances at 0.1, -0.5 < -0.1 and 0.2 > 0.1, so a short
                    ' signal is posted.
                    If (alTBO(lPeak1) - alTBO(lPeak2) > lMinDays) AndAlso _
                    (afIndicator(lPeak1) < afIndicator(lPeak2)) Then
                        fTime = (afIndicator(lPeak1) - afIndicator(lPeak2)) / (alTBO(lPeak1) - alTBO(lPeak2))
                        fPrice = (afPrice(lPeak1) - afPrice(lPeak2)) / (alTBO(lPeak1) - alTBO(lPeak2))
                        If (fTime < -fSlopeTolIndic) AndAlso (fPrice > fSlopeTolClose) Then
                            oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, lStart, Nothing, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                            oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, lStart, afIndicator(lStart), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                            If bPlot Then
                                oPlot.PlotFullLine(lPeak2, afIndicator(lPeak2), lPeak1, afIndicator(lPeak1), anLineColor(1), anLineStyle(1), anLineWidth(1), afMin, afMax)
                                oPlot.PlotPriceLine(lPeak2, afPrice(lPeak2), lPeak1, afPrice(lPeak1), anLineColor(1), anLineStyle(1), CShort(1))
                            End If
                        End If
                    End If
                End If
            End If

            ' Mirror of the peak branch: a higher indicator valley paired with a falling price
            ' slope gives a long signal.
            If lValley1 <> anValleys(lStart) Then
                lValley2 = lValley1
                lValley1 = anValleys(lStart)
                If lValley2 >= 0 Then
                    If bPlot Then
                        If lPeak1 >= 0 Then
                            If afIndicator(lValley1) > -1.0E+20! AndAlso _
                            afIndicator(lValley1) < 1.0E+20! AndAlso _
                            afIndicator(lPeak1) > -1.0E+20! AndAlso _
                            afIndicator(lPeak1) < 1.0E+20! Then
                                oPlot.PlotFullLine(lPeak1, afIndicator(lPeak1), lValley1, afIndicator(lValley1), anLineColor(2), anLineStyle(2), anLineWidth(2), afMin, afMax)
                            End If
                        End If
                    End If
                    If (alTBO(lValley1) - alTBO(lValley2) > lMinDays) AndAlso _
                    (afIndicator(lValley1) > afIndicator(lValley2)) Then
                        fTime = (afIndicator(lValley1) - afIndicator(lValley2)) / (alTBO(lValley1) - alTBO(lValley2))
                        fPrice = (afPrice(lValley1) - afPrice(lValley2)) / (alTBO(lValley1) - alTBO(lValley2))
                        If (fTime > fSlopeTolIndic) AndAlso (fPrice < -fSlopeTolClose) Then
                            oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, lStart, Nothing, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                            oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, lStart, afIndicator(lStart), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                            If bPlot Then
                                oPlot.PlotFullLine(lValley2, afIndicator(lValley2), lValley1, afIndicator(lValley1), anLineColor(1), anLineStyle(1), anLineWidth(1), afMin, afMax)
                                oPlot.PlotPriceLine(lValley2, afPrice(lValley2), lValley1, afPrice(lValley1), anLineColor(1), anLineStyle(1), anLineWidth(1))
                            End If
                        End If
                    End If
                End If
            End If
        Next lStart
    End Sub

    ''' <summary>
    ''' Returns True while the forward scan in PeakSignalsUsingZigZag should keep going past bar n.
    ''' That happens when n is outside 0..lEndRec, when there is no prior pivot and bar n has none
    ''' either, or when bar n reports the same pivot or one no more than lMinDays alTBO units after
    ''' it.
    ''' </summary>
    Private Function NextPeakValley( _
                    ByVal lLastPeakValley As Integer, _
                    ByRef anPeakValleys As Integer(), _
                    ByVal n As Integer, _
                    ByVal lEndRec As Integer, _
                    ByRef alTBO As Integer(), _
                    ByVal lMinDays As Integer) As Boolean

        If n < 0 OrElse n > lEndRec Then
            Return True
        End If

        If lLastPeakValley < 0 Then
            Return CBool(anPeakValleys(n) < 0)
        End If

        ' Or evaluates both operands, so when lLastPeakValley is not negative, anPeakValleys(n)
        ' must be a valid alTBO index even if it equals lLastPeakValley.
        NextPeakValley = CBool((lLastPeakValley = anPeakValleys(n)) Or _
                               ((alTBO(anPeakValleys(n)) - alTBO(lLastPeakValley)) <= lMinDays))
    End Function

    ''' <summary>
    ''' Looks for three bars above afPRV_UBound whose middle bar is the highest. It then scans
    ''' forward until anPeaks reports a peak newer than, and more than lMinDays alTBO units past,
    ''' the peak at the turn, and posts a short signal at that later bar. Long signals mirror this
    ''' with afPRV_LBound and anValleys. When bPlot is set, a separate first pass draws the zigzag.
    ''' </summary>
    Public Sub PeakSignalsUsingZigZag( _
                    ByVal lStartRec As Integer, _
                    ByVal lEndRec As Integer, _
                    ByRef afIndicator As Single(), _
                    ByRef alTBO As Integer(), _
                    ByRef afPRV_UBound As Single(), _
                    ByRef afPRV_LBound As Single(), _
                    ByVal lMinDays As Integer, _
                    ByRef anPeaks As Integer(), _
                    ByRef anValleys As Integer(), _
                    ByVal oSignals As EldeLin.IOTSignals, _
                    ByVal bPlot As Boolean, _
                    ByVal oPlot As EldeLin.IOTSystemPlot, _
                    ByRef afMin As Single(), _
                    ByRef afMax As Single(), _
                    ByVal anLineColor As Integer(), _
                    ByVal anLineStyle As EldeLin.enuLineStyle(), _
                    ByVal anLineWidth As Short(), _
                    ByVal nLineIndex As Short)

        Dim lLastPeak As Integer
        Dim lLastValley As Integer

        Dim lStart As Integer

        ' Two earlier bars are needed for the three-bar pattern.
        lStart = lStartRec + 2
        If lStart > lEndRec Then
            Return
        End If

        ' Tracks the largest peak and valley indices seen so far and draws a segment each time
        ' either one advances, using style slot nLineIndex. The confirmation lines use slot
        ' nLineIndex + 1, so the style arrays need entries for both slots.
        If bPlot Then
            lLastPeak = anPeaks(lStartRec)
            lLastValley = anValleys(lStartRec)
            For lStart = lStart To lEndRec
                If anPeaks(lStart) > lLastPeak Then
                    lLastPeak = anPeaks(lStart)
                    ' The valley test is > 0, not >= 0, so a valley at index 0 never starts a
                    ' segment.
                    If lLastPeak >= 0 And lLastValley > 0 Then
                        oPlot.PlotFullLine(lLastValley, afIndicator(lLastValley), _
                            lLastPeak, afIndicator(lLastPeak), anLineColor(CInt(nLineIndex)), _
                            anLineStyle(CInt(nLineIndex)), anLineWidth(CInt(nLineIndex)), afMin, afMax)
                    End If
                End If

                If anValleys(lStart) > lLastValley Then
                    lLastValley = anValleys(lStart)
                    If lLastPeak >= 0 And lLastValley > 0 Then
                        oPlot.PlotFullLine(lLastPeak, afIndicator(lLastPeak), _
                            lLastValley, afIndicator(lLastValley), anLineColor(CInt(nLineIndex)), _
                            anLineStyle(CInt(nLineIndex)), anLineWidth(CInt(nLineIndex)), afMax, afMin)
                    End If
                End If
            Next
        End If

        ' The inner Do loops advance lStart, and Next then adds one more, so scanning resumes
        ' after the bar where the confirmation search stopped. If the search ran past lEndRec, the
        ' For loop ends.
        For lStart = lStartRec + 2 To lEndRec
            ' A zero in any of the six indicator or upper-bound values skips the bar.
            If afIndicator(lStart) <> 0.0F AndAlso _
            afIndicator(lStart - 1) <> 0.0F AndAlso _
            afIndicator(lStart - 2) <> 0.0F AndAlso _
            afPRV_UBound(lStart) <> 0.0F AndAlso _
            afPRV_UBound(lStart - 1) <> 0.0F AndAlso _
            afPRV_UBound(lStart - 2) <> 0.0F Then
                If CBool(afIndicator(lStart) > afPRV_UBound(lStart)) And CBool(afIndicator(lStart - 1) > afPRV_UBound(lStart - 1)) And _
                                        CBool(afIndicator(lStart - 2) > afPRV_UBound(lStart - 2)) Then
                    ' Example: readings 72, 75, 73 all above a bound of 70 make the middle bar a
                    ' local high, so the indicator has just turned down.
                    If (afIndicator(lStart) < afIndicator(lStart - 1)) AndAlso (afIndicator(lStart - 1) > afIndicator(lStart - 2)) Then
                        lLastPeak = anPeaks(lStart)
                        ' Moves past bars whose peak is the same as lLastPeak or too close to it
                        ' in alTBO terms.
                        Do While (lStart <= lEndRec) AndAlso (NextPeakValley(lLastPeak, anPeaks, lStart, lEndRec, alTBO, lMinDays))
                            lStart += 1
                        Loop

                        ' A signal needs a strictly newer, valid peak found no later than lEndRec,
                        ' with a valid starting peak as well.
                        If (lStart <= lEndRec) AndAlso _
                        (anPeaks(lStart) > lLastPeak) AndAlso _
                        (anPeaks(lStart) > -1) AndAlso (lLastPeak > -1) Then
                            If bPlot Then
                                oPlot.PlotFullLine(lLastPeak, afIndicator(lLastPeak), _
                                    anPeaks(lStart), afIndicator(anPeaks(lStart)), anLineColor(nLineIndex + 1), _
                                    anLineStyle(nLineIndex + 1), anLineWidth(nLineIndex + 1), afMax, afMin)
                            End If
                            oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, lStart, Nothing, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                            oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, lStart, afIndicator(lStart), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                        End If
                    End If
                ElseIf CBool(afIndicator(lStart) < afPRV_LBound(lStart)) And CBool(afIndicator(lStart - 1) < afPRV_LBound(lStart - 1)) And _
                    CBool(afIndicator(lStart - 2) < afPRV_LBound(lStart - 2)) Then
                    If (afIndicator(lStart) > afIndicator(lStart - 1)) AndAlso (afIndicator(lStart - 1) < afIndicator(lStart - 2)) Then
                        lLastValley = anValleys(lStart)
                        Do While (lStart <= lEndRec) AndAlso (NextPeakValley(lLastValley, anValleys, lStart, lEndRec, alTBO, lMinDays))
                            lStart += 1
                        Loop
                        If (lStart <= lEndRec) AndAlso _
                        (anValleys(lStart) > lLastValley) AndAlso _
                        (anValleys(lStart) > -1) AndAlso (lLastValley > -1) Then
                            If bPlot Then
                                oPlot.PlotFullLine(lLastValley, afIndicator(lLastValley), _
                                    anValleys(lStart), afIndicator(anValleys(lStart)), anLineColor(nLineIndex + 1), _
                                    anLineStyle(nLineIndex + 1), anLineWidth(nLineIndex + 1), afMax, afMin)
                            End If
                            oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, lStart, Nothing, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                            oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, lStart, afIndicator(lStart), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                        End If

                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Emits a long signal when afData crosses from negative to positive and already exceeds
    ''' fBound(n) on the crossing bar; short signals mirror this. There is no retry on later bars.
    ''' Example: -0.4 then 0.9 with bound 0.5 is a long signal, while a bound of 1.0 gives none. A
    ''' bar exactly at zero counts as neither side, so passing through zero produces no signal, and
    ''' a zero bound disables that bar.
    ''' </summary>
    Public Sub TrendSignalsWithBounds( _
                ByVal lStartRec As Integer, _
                ByVal lEndRec As Integer, _
                ByRef fBound As Single(), _
                ByRef afData As Single(), _
                ByVal oSignals As EldeLin.IOTSignals)

        ' The first pass reads afData(lStartRec - 1), so lStartRec must be at least 1.
        For n As Integer = lStartRec To lEndRec
            If afData(n) > 0.0 AndAlso _
            afData(n - 1) < 0.0 Then
                If (afData(n) > fBound(n)) AndAlso _
                fBound(n) <> 0.0F Then
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, n, Nothing, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, n, afData(n), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                End If
            ElseIf afData(n) < 0.0 AndAlso _
                afData(n - 1) > 0.0 Then
                ' The test -fBound(n) <> 0 is equivalent to fBound(n) <> 0, matching the long
                ' branch.
                If (afData(n) < -fBound(n)) AndAlso _
                -fBound(n) <> 0.0F Then
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, n, Nothing, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, n, afData(n), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                End If
            End If
        Next
    End Sub


End Module
