' Turns price and indicator series into trade signals and, when bPlot is True, into chart
' drawings. Each public routine walks candles in order from a start record to an end record. It
' keeps its running state in locals and reports signals through AddSignal or AddSignalToPlot on
' the CSignalsBase it is given, while drawings go to the CSystemPlotBase. GenericPeak reacts to an
' indicator turning back from beyond two levels, GenericDivergence compares successive indicator
' peaks and valleys against price, and GenerateTrendLineSignals tests closes against trend lines
' fetched from the data provider. GenerateCandleSignals keeps rolling candle-body averages and
' hands each candle to one of nine private pattern checks chosen by a number, and those checks
' share Draw_CN_Rectangle to box the matched candles.
Imports EldeLin

Public Module modSystemSignals
    ''' <summary>
    ''' Lowest finite Single value. Indicator arrays hold it where no value exists, and
    ''' GenericDivergence and GetStartIndex skip leading entries equal to it.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -3.4028235E+38
    ''' <summary>
    ''' Highest finite Single value, the upper counterpart of FLT_FLOOR.
    ''' </summary>
    Public Const FLT_CEILING As Single = 3.4028235E+38
    Public Const DEFAULT_DPZ As Single = 25
    ''' <summary>
    ''' Emits a long when the indicator, after crossing below fLevelLow, turns upward while still
    ''' below it. Emits a short when, after crossing above fLevelHigh, it turns downward while still
    ''' above it. Each candle is compared with the one before from lStartrec + 1 on, so
    ''' afIndicator(lStartrec) must exist; with lEndRec &lt;= lStartrec nothing is emitted. Example
    ''' with levels 20 and 80: values 25, 15, 12, 14 arm the low zone on 15 and fire a long on 14,
    ''' plotted at 14.
    ''' </summary>
    Public Sub GenericPeak(ByVal lStartrec As Integer, ByVal lEndRec As Integer, ByVal fLevelLow As Single, ByVal fLevelHigh As Single, ByVal afIndicator() As Single, _
                           ByVal oSignals As CSignalsBase)
        ' Set on the candle that signals, so the next candle cannot signal. Any candle that does
        ' not signal clears it again, so two signals never fall on consecutive candles.
        Dim bExitPeak As Boolean
        ' Last signal kind: 0 means none since re-arming, 1 long, 2 short. It decides whether a
        ' later level crossing may re-arm a zone.
        Dim nSignal As Integer
        ' True until the first level crossing, letting that first crossing of either level arm its
        ' zone whatever nSignal holds. Both crossing branches clear it.
        Dim bDoLevelLow As Boolean = True
        Dim bInZoneLow As Boolean = False
        Dim bInZoneHigh As Boolean = False
        Dim fPreviousIndicator As Single = afIndicator(lStartrec)
        Dim lCandle As Integer = lStartrec + 1
        While lCandle <= lEndRec
            ' Long case: the low zone is armed, the previous value is still below fLevelLow and
            ' the current value is higher than the previous one. The signal arms the high zone at
            ' once, so the next short needs only a downturn from above fLevelHigh, not a fresh
            ' crossing.
            If Not bExitPeak AndAlso bInZoneLow AndAlso fPreviousIndicator < fLevelLow AndAlso afIndicator(lCandle) > fPreviousIndicator Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lCandle, afIndicator(lCandle), enuPCDChartZone.enuChartZoneSystemPlot)
                nSignal = 1
                bInZoneLow = False
                bInZoneHigh = True
                bExitPeak = True
            ElseIf Not bExitPeak AndAlso bInZoneHigh AndAlso fPreviousIndicator > fLevelHigh AndAlso afIndicator(lCandle) < fPreviousIndicator Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lCandle, afIndicator(lCandle), enuPCDChartZone.enuChartZoneSystemPlot)
                nSignal = 2
                bInZoneLow = True
                bInZoneHigh = False
                bExitPeak = True
            ElseIf fPreviousIndicator > fLevelLow AndAlso afIndicator(lCandle) < fLevelLow Then
                If nSignal = 1 OrElse bDoLevelLow Then
                    nSignal = 0
                    bInZoneLow = True
                    bDoLevelLow = False
                End If
                bExitPeak = False
            ElseIf fPreviousIndicator < fLevelHigh AndAlso afIndicator(lCandle) > fLevelHigh Then
                If nSignal = 2 OrElse bDoLevelLow Then
                    nSignal = 0
                    bInZoneHigh = True
                    bDoLevelLow = False
                End If
                bExitPeak = False
            Else
                bExitPeak = False
            End If
            fPreviousIndicator = afIndicator(lCandle)
            lCandle += 1
        End While
    End Sub

    ''' <summary>
    ''' Looks for divergence between indicator and price at successive peaks and valleys. anPeaks(i)
    ''' and anValleys(i) give the index of the latest peak or valley known at candle i, or -1, and
    ''' the entry at a peak's own index is read as the peak before it. A new peak with a lower
    ''' indicator value but higher price yields a short, and a new valley with a higher indicator
    ''' but lower price yields a long. Each signal is placed on candle lInd, where the change is
    ''' first seen, at the turning point's indicator value. With bPlot, segments are collected and
    ''' drawn in one call per pane.
    ''' </summary>
    Public Sub GenericDivergence(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fSlopeTolIndic As Single, ByVal fSlopeTolClose As Single, _
                                 ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afPrice() As Single, _
                                 ByRef afIndicator() As Single, ByVal bPlot As Boolean, ByRef afMin() As Single, ByRef afMax() As Single, _
                                 ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short, _
                                 ByVal nLineIndex As Short, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                                 ByVal oPlot As CSystemPlotBase)
        ' Indices of the current and previous peak or valley; -1 means none seen yet.
        Dim lPeakCurr As Integer = -1
        Dim lPeakPrev As Integer = -1
        Dim lValleyCurr As Integer = -1
        Dim lValleyPrev As Integer = -1
        Dim fSlopeIndic As Single
        Dim fSlopePrice As Single
        ' Slopes divide by differences in anTBO, not in array index, and a pair is tested only
        ' when their anTBO values are more than 5 apart.
        Dim anTBO() As Integer
        Dim afLinesX(,) As Single
        Dim afLinesY(,) As Single
        ' Jagged buffers: index 0 holds segment start points and index 1 end points. Indicator
        ' segments are counted by nLineCount and price segments by nLineCountEx2.
        Dim afIndicLinesX(1)() As Single
        Dim afIndicLinesY(1)() As Single
        Dim afPriceLinesX(1)() As Single
        Dim afPriceLinesY(1)() As Single
        Dim anLineAttr() As Integer
        Dim anLineAttrEx2() As Integer
        Dim anLineTypes() As Integer
        Dim anLineTypesEx2() As Integer
        Dim alLineWidth() As Short
        Dim alLineWidthEx2() As Short
        Dim nLineCount As Integer
        Dim nLineCountEx2 As Integer

        ' Tolerances are compared as magnitudes, so a negative argument behaves like its positive
        ' value.
        fSlopeTolIndic = Math.Abs(fSlopeTolIndic)
        fSlopeTolClose = Math.Abs(fSlopeTolClose)
        ' oDP must be a COTDPBase underneath; otherwise this cast throws before any signal is
        ' produced.
        anTBO = CType(oDP, COTDPBase).ArrTBO
        Dim lCandleCount As Integer = lEndRec - lStartRec + 1
        ' Ranges of fewer than 6 candles return at once with no signals or drawing.
        If lCandleCount < 1 Then Return
        If lCandleCount < 6 Then Return

        ' Scanning starts 6 candles after lStartRec and skips leading FLT_FLOOR entries, so an
        ' indicator still warming up cannot produce a turning point. Example: lStartRec 100 with
        ' values valid from 110 starts the loop at 110.
        Dim lInd As Integer = lStartRec + 5 + 1
        While lInd <= lEndRec
            If afIndicator(lInd) <> FLT_FLOOR Then Exit While
            lInd += 1
        End While

        ' The peak and valley already known at the first usable candle become the starting state.
        ' Only peaks or valleys that appear later in the range trigger checks.
        If lInd <= lEndRec Then
            lPeakCurr = anPeaks(lInd)
            lValleyCurr = anValleys(lInd)
            If lPeakCurr > -1 Then
                lPeakPrev = anPeaks(lPeakCurr)
            End If
            If lValleyCurr > -1 Then
                lValleyPrev = anValleys(lValleyCurr)
            End If
        End If

        ' Each buffer gets one slot per candle in range; nLineCount and nLineCountEx2 index the
        ' next free slot.
        If bPlot Then
            ReDim afPriceLinesX(0)(lCandleCount - 1)
            ReDim afPriceLinesY(0)(lCandleCount - 1)
            ReDim afPriceLinesX(1)(lCandleCount - 1)
            ReDim afPriceLinesY(1)(lCandleCount - 1)
            ReDim anLineAttrEx2(lCandleCount - 1)
            ReDim anLineTypesEx2(lCandleCount - 1)
            ReDim alLineWidthEx2(lCandleCount - 1)
            ReDim afIndicLinesX(0)(lCandleCount - 1)
            ReDim afIndicLinesY(0)(lCandleCount - 1)
            ReDim afIndicLinesX(1)(lCandleCount - 1)
            ReDim afIndicLinesY(1)(lCandleCount - 1)
            ReDim anLineAttr(lCandleCount - 1)
            ReDim anLineTypes(lCandleCount - 1)
            ReDim alLineWidth(lCandleCount - 1)
        End If

        While lInd <= lEndRec

            ' A change in anPeaks(lInd) means a new peak was found, and the old current peak
            ' becomes the previous one. Nothing is tested while no previous peak exists (lPeakPrev
            ' is -1).
            If lPeakCurr <> anPeaks(lInd) Then
                lPeakPrev = lPeakCurr
                lPeakCurr = anPeaks(lInd)
                If lPeakPrev >= 0 Then
                    If bPlot Then
                        If lValleyCurr >= 0 Then
                            ' Zigzag segment from the latest valley to the new peak. It is skipped
                            ' when either value lies outside ±1E+20, which keeps sentinel values
                            ' such as FLT_FLOOR off the chart.
                            If afIndicator(lValleyCurr) > -1E+20 And afIndicator(lValleyCurr) < 1E+20 And afIndicator(lPeakCurr) > -1E+20 And afIndicator(lPeakCurr) < 1E+20 Then
                                afIndicLinesX(0)(nLineCount) = lValleyCurr
                                afIndicLinesY(0)(nLineCount) = afIndicator(lValleyCurr)
                                afIndicLinesX(1)(nLineCount) = lPeakCurr
                                afIndicLinesY(1)(nLineCount) = afIndicator(lPeakCurr)
                                anLineTypes(nLineCount) = 2
                                ' Zigzag segments store nLineIndex and divergence segments store
                                ' nLineIndex + 1 in the per-segment width array later handed to
                                ' the plot.
                                alLineWidth(nLineCount) = nLineIndex
                                nLineCount += 1
                            End If
                        End If
                    End If
                    ' The two peaks must be more than 5 anTBO units apart, and the indicator must
                    ' make a lower peak.
                    If anTBO(lPeakCurr) - anTBO(lPeakPrev) > 5 Then
                        If afIndicator(lPeakCurr) < afIndicator(lPeakPrev) Then
                            ' Slopes are per anTBO unit. Example: peaks at anTBO 100 and 110 with
                            ' indicator 70 then 60 give -1, and price 50 then 52 gives 0.2; with
                            ' tolerances 0.5 and 0.1 both tests pass and a short is emitted.
                            fSlopeIndic = (afIndicator(lPeakCurr) - afIndicator(lPeakPrev)) / (anTBO(lPeakCurr) - anTBO(lPeakPrev))
                            fSlopePrice = (afPrice(lPeakCurr) - afPrice(lPeakPrev)) / (anTBO(lPeakCurr) - anTBO(lPeakPrev))
                            If fSlopeIndic < -fSlopeTolIndic AndAlso fSlopePrice > fSlopeTolClose Then
                                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lInd, afIndicator(lPeakCurr), enuPCDChartZone.enuChartZoneSystemPlot)

                                If bPlot Then
                                    ' The divergence is recorded twice: between the two peaks on
                                    ' the indicator pane and between the same candles on price.
                                    afIndicLinesX(0)(nLineCount) = lPeakPrev
                                    afIndicLinesY(0)(nLineCount) = afIndicator(lPeakPrev)
                                    afIndicLinesX(1)(nLineCount) = lPeakCurr
                                    afIndicLinesY(1)(nLineCount) = afIndicator(lPeakCurr)
                                    anLineTypes(nLineCount) = 2
                                    alLineWidth(nLineCount) = CShort(nLineIndex + 1)
                                    nLineCount += 1
                                    afPriceLinesX(0)(nLineCountEx2) = lPeakPrev
                                    afPriceLinesY(0)(nLineCountEx2) = afPrice(lPeakPrev)
                                    afPriceLinesX(1)(nLineCountEx2) = lPeakCurr
                                    afPriceLinesY(1)(nLineCountEx2) = afPrice(lPeakCurr)
                                    anLineTypesEx2(nLineCountEx2) = 2
                                    alLineWidthEx2(nLineCountEx2) = CShort(nLineIndex + 1)
                                    nLineCountEx2 += 1
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Valleys mirror the peak handling: a segment from the current peak to the new valley,
            ' then a long when the indicator slope exceeds fSlopeTolIndic while the price slope is
            ' below -fSlopeTolClose.
            If lValleyCurr <> anValleys(lInd) Then
                lValleyPrev = lValleyCurr
                lValleyCurr = anValleys(lInd)
                If lValleyPrev >= 0 Then
                    If bPlot Then
                        If lPeakCurr >= 0 Then
                            If afIndicator(lValleyCurr) > -1E+20 AndAlso afIndicator(lValleyCurr) < 1E+20 AndAlso afIndicator(lPeakCurr) > -1E+20 And afIndicator(lPeakCurr) < 1E+20 Then
                                afIndicLinesX(0)(nLineCount) = lPeakCurr
                                afIndicLinesY(0)(nLineCount) = afIndicator(lPeakCurr)
                                afIndicLinesX(1)(nLineCount) = lValleyCurr
                                afIndicLinesY(1)(nLineCount) = afIndicator(lValleyCurr)
                                anLineTypes(nLineCount) = 2
                                alLineWidth(nLineCount) = nLineIndex
                                nLineCount += 1
                            End If
                        End If
                    End If
                    If anTBO(lValleyCurr) - anTBO(lValleyPrev) > 5 Then
                        If afIndicator(lValleyCurr) > afIndicator(lValleyPrev) Then
                            ' Example: valleys at anTBO 200 and 210 with indicator 30 then 40 give
                            ' slope 1, and price 80 then 78 gives -0.2; with tolerances 0.5 and
                            ' 0.1 a long is emitted at lInd.
                            fSlopeIndic = (afIndicator(lValleyCurr) - afIndicator(lValleyPrev)) / (anTBO(lValleyCurr) - anTBO(lValleyPrev))
                            fSlopePrice = (afPrice(lValleyCurr) - afPrice(lValleyPrev)) / (anTBO(lValleyCurr) - anTBO(lValleyPrev))
                            If fSlopeIndic > fSlopeTolIndic AndAlso fSlopePrice < -fSlopeTolClose Then
                                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lInd, afIndicator(lValleyCurr), enuPCDChartZone.enuChartZoneSystemPlot)
                                If bPlot Then
                                    afIndicLinesX(0)(nLineCount) = lValleyPrev
                                    afIndicLinesY(0)(nLineCount) = afIndicator(lValleyPrev)
                                    afIndicLinesX(1)(nLineCount) = lValleyCurr
                                    afIndicLinesY(1)(nLineCount) = afIndicator(lValleyCurr)
                                    anLineTypes(nLineCount) = 2
                                    alLineWidth(nLineCount) = CShort(nLineIndex + 1)
                                    nLineCount += 1
                                    afPriceLinesX(0)(nLineCountEx2) = lValleyPrev
                                    afPriceLinesY(0)(nLineCountEx2) = afPrice(lValleyPrev)
                                    afPriceLinesX(1)(nLineCountEx2) = lValleyCurr
                                    afPriceLinesY(1)(nLineCountEx2) = afPrice(lValleyCurr)
                                    anLineTypesEx2(nLineCountEx2) = 2
                                    alLineWidthEx2(nLineCountEx2) = CShort(nLineIndex + 1)
                                    nLineCountEx2 += 1
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            lInd += 1
        End While
        ' Buffered segments are packed into two-column arrays, with column 0 the start and column
        ' 1 the end, as the plot calls receive them. ReDim Preserve then trims the attribute, type
        ' and width arrays to the used count.
        If bPlot Then
            If nLineCount > 0 Then
                ' ReDim takes an upper bound, so these arrays have nLineCount + 1 rows, of which
                ' the first nLineCount are filled.
                ReDim afLinesX(nLineCount, 1)
                ReDim afLinesY(nLineCount, 1)
                For lInd = 0 To nLineCount - 1
                    afLinesX(lInd, 0) = afIndicLinesX(0)(lInd)
                    afLinesX(lInd, 1) = afIndicLinesX(1)(lInd)
                    afLinesY(lInd, 0) = afIndicLinesY(0)(lInd)
                    afLinesY(lInd, 1) = afIndicLinesY(1)(lInd)
                Next
                ReDim Preserve anLineAttr(nLineCount - 1)
                ReDim Preserve anLineTypes(nLineCount - 1)
                ReDim Preserve alLineWidth(nLineCount - 1)
                ' Indicator segments are drawn with the afMin and afMax range; the price segments
                ' below are drawn without one.
                oPlot.PlotFullMultiPolyLine(afLinesX, afLinesY, anLineAttr, anLineTypes, alLineWidth, nLineCount, anLineColor, anLineStyle, anLineWidth, afMin, afMax)
            End If
            If nLineCountEx2 > 0 Then
                ReDim afLinesX(nLineCountEx2, 1)
                ReDim afLinesY(nLineCountEx2, 1)
                For lInd = 0 To nLineCountEx2 - 1
                    afLinesX(lInd, 0) = afPriceLinesX(0)(lInd)
                    afLinesX(lInd, 1) = afPriceLinesX(1)(lInd)
                    afLinesY(lInd, 0) = afPriceLinesY(0)(lInd)
                    afLinesY(lInd, 1) = afPriceLinesY(1)(lInd)
                Next
                ReDim Preserve anLineAttrEx2(nLineCountEx2 - 1)
                ReDim Preserve anLineTypesEx2(nLineCountEx2 - 1)
                ReDim Preserve alLineWidthEx2(nLineCountEx2 - 1)
                oPlot.PlotPriceMultiPolyLine(afLinesX, afLinesY, anLineAttrEx2, anLineTypesEx2, alLineWidthEx2, nLineCountEx2, anLineColor, anLineStyle, anLineWidth)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tests each close against the active low and high trend lines from the data provider's trend
    ''' line calculation. Only a rising low line and a falling high line that start after lStartRec
    ''' are used. If the previous close was within the band around a line, the current close
    ''' decides. With bBreak False, a close further from the line than the band gives a signal away
    ''' from it; with bBreak True, a close through it by more than the band gives the opposite
    ''' signal. A signalled line is drawn as three price lines when it is replaced or the range
    ''' ends.
    ''' </summary>
    Public Sub GenerateTrendLineSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef oDP As COTDPBase, _
                                        ByVal bBreak As Boolean, ByVal fTBand As Single, ByVal enuTerm As enuTerm, _
                                        ByRef oSignals As CSignalsBase, ByRef oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
                                        ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim oCalc As CCalculationsBase
        Dim anTBO() As Integer
        Dim anLowTrendLines() As Integer
        Dim anHighTrendLines() As Integer
        Dim lLowTrendLine As Integer = -1
        Dim lHighTrendLine As Integer = -1
        Dim ltlHighTrendLine As tTrendLine
        Dim ltlLowTrendLine As tTrendLine
        Dim fHigh() As Single
        Dim fLow() As Single
        Dim fClose() As Single
        Dim fBand As Single
        Dim fDif As Single
        Dim bTopBreach As Boolean = False
        Dim bBottomBreach As Boolean = False
        Dim lLowSignUsed As Integer
        Dim lHighSignUsed As Integer

        anTBO = oDP.ArrTBO
        ' ArrayIntegerData(0) and (1) hold, per candle, a value identifying the active high and
        ' low trend line. TrendLineData turns that value into start, slope and intercept.
        oCalc = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeTrendLines, enuTerm, New Single() {0})
        anHighTrendLines = oCalc.ArrayIntegerData(0)
        anLowTrendLines = oCalc.ArrayIntegerData(1)

        fHigh = CType(oDP, CNSDPBase).ArrHigh()
        fLow = CType(oDP, CNSDPBase).ArrLow()
        fClose = CType(oDP, CNSDPBase).ArrClose()

        ' Starts one past lStartRec because each test also reads the previous candle.
        For lInd As Integer = lStartRec + 1 To lEndRec
            If Not anHighTrendLines Is Nothing Then
                ' When the line identifier changes, a flagged breach of the old line is drawn
                ' first and then the new line's data is loaded. The three lines run from the line
                ' start to the signal candle at the candle highs shifted by -fBand, 0 and +fBand,
                ' using style entries 0, 1 and 2.
                If lHighTrendLine <> anHighTrendLines(lInd) Then
                    'if we have an instance of a line, plot it
                    If bTopBreach Then
                        If bPlot Then
                            oPlot.PlotPriceLine(ltlHighTrendLine.nStart, fHigh(ltlHighTrendLine.nStart) - fBand, lHighSignUsed, fHigh(lHighSignUsed) - fBand, anLineColor(0), anLineStyle(0), anLineWidth(0))
                            oPlot.PlotPriceLine(ltlHighTrendLine.nStart, fHigh(ltlHighTrendLine.nStart), lHighSignUsed, fHigh(lHighSignUsed), anLineColor(1), anLineStyle(1), anLineWidth(1))
                            oPlot.PlotPriceLine(ltlHighTrendLine.nStart, fHigh(ltlHighTrendLine.nStart) + fBand, lHighSignUsed, fHigh(lHighSignUsed) + fBand, anLineColor(2), anLineStyle(2), anLineWidth(2))
                        End If
                        bTopBreach = False
                    End If
                    lHighTrendLine = anHighTrendLines(lInd)
                    ltlHighTrendLine = oCalc.TrendLineData(True, lHighTrendLine)
                End If
            End If
            If Not anLowTrendLines Is Nothing Then
                ' Same handling for the low line, drawn at the candle lows.
                If lLowTrendLine <> anLowTrendLines(lInd) Then
                    'if we have an instance of a line, plot it
                    If bBottomBreach Then
                        If bPlot Then
                            oPlot.PlotPriceLine(ltlLowTrendLine.nStart, fLow(ltlLowTrendLine.nStart) - fBand, lLowSignUsed, fLow(lLowSignUsed) - fBand, anLineColor(0), anLineStyle(0), anLineWidth(0))
                            oPlot.PlotPriceLine(ltlLowTrendLine.nStart, fLow(ltlLowTrendLine.nStart), lLowSignUsed, fLow(lLowSignUsed), anLineColor(1), anLineStyle(1), anLineWidth(1))
                            oPlot.PlotPriceLine(ltlLowTrendLine.nStart, fLow(ltlLowTrendLine.nStart) + fBand, lLowSignUsed, fLow(lLowSignUsed) + fBand, anLineColor(2), anLineStyle(2), anLineWidth(2))
                        End If
                        bBottomBreach = False
                    End If
                    lLowTrendLine = anLowTrendLines(lInd)
                    ltlLowTrendLine = oCalc.TrendLineData(False, lLowTrendLine)
                End If
            End If

            ' The low line is used only if it starts after lStartRec and rises.
            If ltlLowTrendLine.nStart > lStartRec AndAlso ltlLowTrendLine.fSlope > 0 Then
                ' The line value at a candle is slope times that candle's anTBO value plus
                ' intercept, and the band is fTBand percent of it. Example: a line at 100 with
                ' fTBand 2 gives a band of 2, so a previous close of 101 (distance 1) counts as
                ' touching.
                Dim fLine As Single = ltlLowTrendLine.fSlope * anTBO(lInd - 1) + ltlLowTrendLine.fIntercept
                fBand = fLine * fTBand / 100
                fDif = fLine - fClose(lInd - 1)
                If fDif < 0 Then
                    fDif = fDif * -1
                End If
                ' After a touch on the previous candle, the current close is compared with the
                ' line at this candle. Example continued: a line at 101 gives a band of 2.02; a
                ' close of 104 gives fDif 3 > 2.02, a long in bounce mode, and a close of 98 gives
                ' -3 < -2.02, a short in break mode.
                If fDif < fBand Then
                    fLine = ltlLowTrendLine.fSlope * anTBO(lInd) + ltlLowTrendLine.fIntercept
                    fBand = fLine * fTBand / 100
                    fDif = fClose(lInd) - fLine
                    If Not bBreak AndAlso fDif > fBand Then
                        ' The bounce marker sits at the candle high minus the band; the break
                        ' marker sits at the low plus the band.
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lInd, fHigh(lInd) - fBand, enuPCDChartZone.enuChartZonePricePlot)
                        lLowSignUsed = lInd
                        bBottomBreach = True
                    ElseIf bBreak AndAlso fDif < -fBand Then
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lInd, fLow(lInd) + fBand, enuPCDChartZone.enuChartZonePricePlot)

                        lHighSignUsed = lInd
                        bTopBreach = True
                    End If
                End If
            End If

            ' The high line is used only if it starts after lStartRec and falls. Bounce mode
            ' signals short on a close more than the band below it, and break mode signals long on
            ' a close more than the band above it.
            If ltlHighTrendLine.nStart > lStartRec AndAlso ltlHighTrendLine.fSlope < 0 Then
                Dim fLine As Single = ltlHighTrendLine.fSlope * anTBO(lInd - 1) + ltlHighTrendLine.fIntercept
                fBand = fLine * fTBand / 100
                fDif = fLine - fClose(lInd - 1)
                If fDif < 0 Then
                    fDif = fDif * -1
                End If
                If fDif < fBand Then
                    fLine = ltlHighTrendLine.fSlope * anTBO(lInd) + ltlHighTrendLine.fIntercept
                    fBand = fLine * fTBand / 100
                    fDif = fClose(lInd) - fLine
                    If Not bBreak AndAlso fDif < -fBand Then
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lInd, fHigh(lInd) + fBand, enuPCDChartZone.enuChartZonePricePlot)
                        lHighSignUsed = lInd
                        bTopBreach = True
                    ElseIf bBreak AndAlso fDif > fBand Then
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lInd, fLow(lInd) - fBand, enuPCDChartZone.enuChartZonePricePlot)
                        lLowSignUsed = lInd
                        bBottomBreach = True
                    End If
                End If
            End If
        Next
        ' Breaches still pending at the end of the range are drawn here, since no later line
        ' change would draw them. fBand is shared by both line tests, so the offset used is
        ' whatever value was computed last.
        If bPlot Then
            If bBottomBreach Then
                oPlot.PlotPriceLine(ltlLowTrendLine.nStart, fLow(ltlLowTrendLine.nStart) - fBand, lLowSignUsed, fLow(lLowSignUsed) - fBand, anLineColor(0), anLineStyle(0), anLineWidth(0))
                oPlot.PlotPriceLine(ltlLowTrendLine.nStart, fLow(ltlLowTrendLine.nStart), lLowSignUsed, fLow(lLowSignUsed), anLineColor(1), anLineStyle(1), anLineWidth(1))
                oPlot.PlotPriceLine(ltlLowTrendLine.nStart, fLow(ltlLowTrendLine.nStart) + fBand, lLowSignUsed, fLow(lLowSignUsed) + fBand, anLineColor(2), anLineStyle(2), anLineWidth(2))
            End If
            If bTopBreach Then
                oPlot.PlotPriceLine(ltlHighTrendLine.nStart, fHigh(ltlHighTrendLine.nStart) - fBand, lHighSignUsed, fHigh(lHighSignUsed) - fBand, anLineColor(0), anLineStyle(0), anLineWidth(0))
                oPlot.PlotPriceLine(ltlHighTrendLine.nStart, fHigh(ltlHighTrendLine.nStart), lHighSignUsed, fHigh(lHighSignUsed), anLineColor(1), anLineStyle(1), anLineWidth(1))
                oPlot.PlotPriceLine(ltlHighTrendLine.nStart, fHigh(ltlHighTrendLine.nStart) + fBand, lHighSignUsed, fHigh(lHighSignUsed) + fBand, anLineColor(2), anLineStyle(2), anLineWidth(2))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first entry that is not FLT_FLOOR. If every entry is FLT_FLOOR it
    ''' returns the last index, and for an empty array it returns -1. Example: {FLT_FLOOR,
    ''' FLT_FLOOR, 5} gives 2.
    ''' </summary>
    Public Function GetStartIndex(ByRef afData() As Single) As Integer
        Dim lInd As Integer = 0
        While lInd <= afData.Length - 1
            If afData(lInd) <> FLT_FLOOR Then Exit While
            lInd += 1
        End While
        If lInd > afData.Length - 1 Then lInd = afData.Length - 1
        Return lInd
    End Function

    ''' <summary>
    ''' Boxes the nCandleSize candles ending at lInd, from their highest high to their lowest low;
    ''' lInd - nCandleSize + 1 must be a valid index. Example: size 3 at lInd 10 with highs 5, 7, 6
    ''' and lows 3, 2, 4 on candles 8 to 10 draws from 8 to 10 between 7 and 2. With size 1 the loop
    ''' is empty and the box covers lInd alone.
    ''' </summary>
    Private Sub Draw_CN_Rectangle(ByVal lInd As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nCandleSize As Integer, ByVal oPlot As CSystemPlotBase, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Dim fHigh As Single = afHigh(lInd)
        Dim fLow As Single = afLow(lInd)
        Dim lLInd2 As Integer
        For lLInd2 = lInd - nCandleSize + 1 To lInd - 1
            If afHigh(lLInd2) > fHigh Then
                fHigh = afHigh(lLInd2)
            End If
            If afLow(lLInd2) < fLow Then
                fLow = afLow(lLInd2)
            End If
        Next
        oPlot.PlotPriceEngulfRect(lInd - nCandleSize + 1, lInd, fHigh, fLow, nLineColor, nLineStyle, nLineWidth)
    End Sub

    ''' <summary>
    ''' The current candle qualifies when its body is at least a fifth of the average body and both
    ''' its open and close lie in the top third of its range. For a short it then needs lNHam
    ''' consecutive candles ending at lInd, each with a higher high and a higher low than the candle
    ''' before; for a long, each must be lower. lInd &gt;= lNHam keeps lInd - lNHam inside the
    ''' array, and lInd &gt; lStartRec + 7 waits for the average to fill.
    ''' </summary>
    Private Sub GenerateSignalsHAM(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal lNHam As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByVal fDif As Single, ByRef afLow() As Single, ByRef afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim lCount As Integer
        Dim nCandleSize As Integer = 2
        ' Example: high 10 and low 7 give fDif 3, so open and close must both exceed 9.
        If lInd >= lNHam AndAlso lInd > lStartRec + 7 AndAlso fBodySize >= fAvgBody / 5 AndAlso afOpen(lInd) > afHigh(lInd) - fDif / 3 AndAlso afClose(lInd) > afHigh(lInd) - fDif / 3 Then
            For lCount = 0 To lNHam - 1
                ' A failing candle sets lCount past the end to stop the loop, and after Next the
                ' counter is lNHam + 2. A full pass leaves exactly lNHam, which the test after the
                ' loop relies on.
                If Not (afHigh(lInd - lCount) > afHigh(lInd - lCount - 1) AndAlso afLow(lInd - lCount) > afLow(lInd - lCount - 1)) Then
                    lCount = lNHam + 1
                End If
            Next
            If lCount = lNHam Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            End If
            For lCount = 0 To lNHam - 1
                If Not (afHigh(lInd - lCount) < afHigh(lInd - lCount - 1) AndAlso afLow(lInd - lCount) < afLow(lInd - lCount - 1)) Then
                    lCount = lNHam + 1
                End If
            Next
            If lCount = lNHam Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A rising candle whose body exceeds the average and spans the previous falling body gives a
    ''' long: its close is at or above that body's open and its open at or below that body's close.
    ''' The direction-reversed case gives a short. Only lInd &gt; 0 is checked, so before lStartRec
    ''' + 7 the average is still 0 and any non-zero body passes the size test.
    ''' </summary>
    Private Sub GenerateSignalsEL(ByVal lInd As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByRef afLow() As Single, ByRef afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim nCandleSize As Integer = 2
        If lInd > 0 Then
            ' And, unlike AndAlso, evaluates every term, so lInd and lInd - 1 must both be valid
            ' indices; the lInd > 0 guard provides that.
            If afClose(lInd) > afOpen(lInd) And fBodySize > fAvgBody And afClose(lInd - 1) < afOpen(lInd - 1) And afClose(lInd) >= afOpen(lInd - 1) And afOpen(lInd) <= afClose(lInd - 1) Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            ElseIf afClose(lInd) < afOpen(lInd) And fBodySize > fAvgBody And afClose(lInd - 1) > afOpen(lInd - 1) And afClose(lInd) <= afOpen(lInd - 1) And afOpen(lInd) >= afClose(lInd - 1) Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Three-candle check on lInd - 2, lInd - 1 and lInd. A long needs a falling first candle with
    ''' a body above its average, then a middle body under half its average whose open and close are
    ''' both below the first candle's open and close. The last candle must then rise and close above
    ''' the first body's midpoint; the mirror gives a short. Example: a first candle opening 110 and
    ''' closing 100 has midpoint 105, so a last close of 106 passes. The guard waits until each
    ''' passed average belongs to its own candle.
    ''' </summary>
    Private Sub GenerateSignalsMES(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal fP2BodySize As Single, ByVal fP2AvgBody As Single, ByVal fPBodySize As Single, ByVal fPAvgBody As Single, ByRef afLow() As Single, ByRef afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim nCandleSize As Integer = 3
        If lInd > lStartRec + 9 Then
            If afClose(lInd) > afOpen(lInd) And afClose(lInd - 2) < afOpen(lInd - 2) And fP2BodySize > fP2AvgBody And fPBodySize < fPAvgBody / 2 And afClose(lInd - 1) < afClose(lInd - 2) And afClose(lInd - 1) < afOpen(lInd - 2) And afOpen(lInd - 1) < afClose(lInd - 2) And afOpen(lInd - 1) < afOpen(lInd - 2) And afClose(lInd) > (afClose(lInd - 2) + afOpen(lInd - 2)) / 2 Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            ElseIf afClose(lInd) < afOpen(lInd) And afClose(lInd - 2) > afOpen(lInd - 2) And fP2BodySize > fP2AvgBody And fPBodySize < fPAvgBody / 2 And afClose(lInd - 1) > afClose(lInd - 2) And afClose(lInd - 1) > afOpen(lInd - 2) And afOpen(lInd - 1) > afClose(lInd - 2) And afOpen(lInd - 1) > afOpen(lInd - 2) And afClose(lInd) < (afClose(lInd - 2) + afOpen(lInd - 2)) / 2 Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Like the previous three-candle check, except that the middle body must be under a twentieth
    ''' of its average. The last candle's open and close must both lie beyond both the middle
    ''' candle's open and close: above for a long, below for a short. The first body's midpoint is
    ''' not tested. Example: a middle average of 4 requires a middle body under 0.2.
    ''' </summary>
    Private Sub GenerateSignalsDS(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal fP2BodySize As Single, ByVal fP2AvgBody As Single, ByVal fPBodySize As Single, ByVal fPAvgBody As Single, ByVal afLow() As Single, ByVal afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim nCandleSize As Integer = 3
        If lInd > lStartRec + 9 Then
            If fP2BodySize > fP2AvgBody AndAlso _
                afClose(lInd) > afOpen(lInd) AndAlso _
                afClose(lInd - 2) < afOpen(lInd - 2) AndAlso _
                fPBodySize < fPAvgBody / 20 AndAlso _
                afClose(lInd - 1) < afClose(lInd - 2) AndAlso _
                afClose(lInd - 1) < afOpen(lInd - 2) AndAlso _
                afOpen(lInd - 1) < afClose(lInd - 2) AndAlso _
                afOpen(lInd - 1) < afOpen(lInd - 2) AndAlso _
                afClose(lInd) > afClose(lInd - 1) AndAlso _
                afClose(lInd) > afOpen(lInd - 1) AndAlso _
                afOpen(lInd) > afClose(lInd - 1) AndAlso _
                afOpen(lInd) > afOpen(lInd - 1) Then

                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            ElseIf fP2BodySize > fP2AvgBody AndAlso _
                    afClose(lInd) < afOpen(lInd) AndAlso _
                    afClose(lInd - 2) > afOpen(lInd - 2) AndAlso _
                    fPBodySize < fPAvgBody / 20 AndAlso _
                    afClose(lInd - 1) > afClose(lInd - 2) AndAlso _
                    afClose(lInd - 1) > afOpen(lInd - 2) AndAlso _
                    afOpen(lInd - 1) > afClose(lInd - 2) AndAlso _
                    afOpen(lInd - 1) > afOpen(lInd - 2) AndAlso _
                    afClose(lInd) < afClose(lInd - 1) AndAlso _
                    afClose(lInd) < afOpen(lInd - 1) AndAlso _
                    afOpen(lInd) < afClose(lInd - 1) AndAlso _
                    afOpen(lInd) < afOpen(lInd - 1) Then

                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A rising candle that opens exactly at its low, with a body at least a fifth of the average
    ''' and an upper shadow longer than a fifth, gives a long. A falling candle that opens exactly
    ''' at its high, with a lower shadow longer than a fifth, gives a short. Example: average 5 sets
    ''' the threshold at 1; open 50 = low, close 52, high 53.5 gives body 2 and upper shadow 1.5, a
    ''' long.
    ''' </summary>
    Private Sub GenerateSignalsBH(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByVal afLow() As Single, ByVal afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim nCandleSize As Integer = 1
        If lInd > lStartRec + 7 Then
            If afClose(lInd) > afOpen(lInd) AndAlso fBodySize >= fAvgBody / 5 AndAlso afOpen(lInd) = afLow(lInd) AndAlso afHigh(lInd) - afClose(lInd) > fAvgBody / 5 Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            ElseIf afClose(lInd) < afOpen(lInd) AndAlso fBodySize >= fAvgBody / 5 AndAlso afOpen(lInd) = afHigh(lInd) AndAlso afClose(lInd) - afLow(lInd) > fAvgBody / 5 Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Two candles of opposite direction, both with bodies above their own averages, where the
    ''' current close lies within a twentieth of the previous body of the previous close. Rising
    ''' after falling gives a long and falling after rising a short. Example: a previous close of
    ''' 100 with body 4 allows a current close from 99.8 to 100.2.
    ''' </summary>
    Private Sub GenerateSignalsCA(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByVal fPBodySize As Single, ByVal fPAvgBody As Single, ByVal afLow() As Single, ByVal afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim nCandleSize As Integer = 2
        If lInd > lStartRec + 8 Then
            If afClose(lInd) > afOpen(lInd) And fBodySize > fAvgBody And afClose(lInd - 1) < afOpen(lInd - 1) And fPBodySize > fPAvgBody And afClose(lInd) >= afClose(lInd - 1) - fPBodySize / 20 And afClose(lInd) <= afClose(lInd - 1) + fPBodySize / 20 Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            ElseIf afClose(lInd) < afOpen(lInd) And fBodySize > fAvgBody And afClose(lInd - 1) > afOpen(lInd - 1) And fPBodySize > fPAvgBody And afClose(lInd) >= afClose(lInd - 1) - fPBodySize / 20 And afClose(lInd) <= afClose(lInd - 1) + fPBodySize / 20 Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Two large bodies of opposite direction where the current candle opens beyond the previous
    ''' close and closes back inside the previous body. For a long the previous candle falls and the
    ''' current one rises, opening below the previous close and closing between the previous close
    ''' and open; the short is the mirror.
    ''' </summary>
    Private Sub GenerateSignalsPL(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByVal fPBodySize As Single, ByVal fPAvgBody As Single, ByVal afLow() As Single, ByVal afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim nCandleSize As Integer = 2
        If lInd > lStartRec + 8 Then
            If afClose(lInd) > afOpen(lInd) AndAlso fBodySize > fAvgBody AndAlso afClose(lInd - 1) < afOpen(lInd - 1) AndAlso fPBodySize > fPAvgBody AndAlso afClose(lInd) < afOpen(lInd - 1) AndAlso afClose(lInd) > afClose(lInd - 1) AndAlso afOpen(lInd) < afClose(lInd - 1) Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            ElseIf afClose(lInd) < afOpen(lInd) AndAlso fBodySize > fAvgBody AndAlso afClose(lInd - 1) > afOpen(lInd - 1) AndAlso fPBodySize > fPAvgBody AndAlso afOpen(lInd) > afClose(lInd - 1) AndAlso afClose(lInd) > afOpen(lInd - 1) AndAlso afClose(lInd) < afClose(lInd - 1) Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both branches need the open and close in the bottom third of the range, and the body size
    ''' against a fifth of the average picks the side: at least a fifth gives a long, smaller gives
    ''' a short. Example: low 20 and high 26 give fDif 6, so open and close must both be under 22.
    ''' </summary>
    Private Sub GenerateSignalsIHM(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByVal fDif As Single, ByVal afLow() As Single, ByVal afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim nCandleSize As Integer = 2
        If lInd > lStartRec + 7 Then
            If fBodySize >= fAvgBody / 5 And afOpen(lInd) < afLow(lInd) + fDif / 3 And afClose(lInd) < afLow(lInd) + fDif / 3 Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            ElseIf fBodySize < fAvgBody / 5 And afOpen(lInd) < afLow(lInd) + fDif / 3 And afClose(lInd) < afLow(lInd) + fDif / 3 Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The current body must be smaller than the average but at least a fifth of it, and lie inside
    ''' the larger previous body of opposite direction. Rising inside a falling candle gives a long,
    ''' and falling inside a rising candle gives a short. While the averages are still 0, fBodySize
    ''' &lt; fAvgBody cannot hold, so no signal appears before they fill.
    ''' </summary>
    Private Sub GenerateSignalsHMR(ByVal lInd As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByVal fPBodySize As Single, ByVal fPAvgBody As Single, ByVal afLow() As Single, ByVal afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim nCandleSize As Integer = 2
        If lInd > 0 Then
            If afClose(lInd) > afOpen(lInd) And fBodySize < fAvgBody And fBodySize >= fAvgBody / 5 And afClose(lInd - 1) < afOpen(lInd - 1) And fPBodySize > fPAvgBody And afClose(lInd) <= afOpen(lInd - 1) And afOpen(lInd) >= afClose(lInd - 1) Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            ElseIf afClose(lInd) < afOpen(lInd) And fBodySize < fAvgBody And fBodySize >= fAvgBody / 5 And afClose(lInd - 1) > afOpen(lInd - 1) And fPBodySize > fPAvgBody And afClose(lInd) >= afOpen(lInd - 1) And afOpen(lInd) <= afClose(lInd - 1) Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then
                    Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Measures the five candles ending at n, so n must be at least 4. Bodies are signed close
    ''' minus open for n down to n - 4, with fBodyOne for n. For n, n - 1 and n - 2, the upper
    ''' shadow is high minus the greater of open and close, and the lower shadow is the lesser of
    ''' the two minus low. Example: open 10, close 12, high 13, low 9 give body 2, upper shadow 1
    ''' and lower shadow 1.
    ''' </summary>
    Friend Sub CandleMeasurements(ByVal afOpen() As Single, ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByRef fBodyOne As Single, ByRef fBodyTwo As Single, ByRef fBodyThree As Single, ByRef fBodyFour As Single, ByRef fBodyFive As Single, ByRef fUpShadowOne As Single, ByRef fUpShadowTwo As Single, ByRef fUpShadowThree As Single, ByRef fLoShadowOne As Single, ByRef fLoShadowTwo As Single, ByRef fLoShadowThree As Single, ByVal n As Integer)
        fBodyFive = afClose(n - 4) - afOpen(n - 4)
        fBodyFour = afClose(n - 3) - afOpen(n - 3)
        fBodyThree = afClose(n - 2) - afOpen(n - 2)
        fBodyTwo = afClose(n - 1) - afOpen(n - 1)
        fBodyOne = afClose(n) - afOpen(n)
        If afClose(n - 2) > afOpen(n - 2) Then
            fLoShadowThree = afOpen(n - 2) - afLow(n - 2)
        Else
            fLoShadowThree = afClose(n - 2) - afLow(n - 2)
        End If
        If afClose(n - 2) < afOpen(n - 2) Then
            fUpShadowThree = afHigh(n - 2) - afOpen(n - 2)
        Else
            fUpShadowThree = afHigh(n - 2) - afClose(n - 2)
        End If
        If afClose(n - 1) > afOpen(n - 1) Then
            fLoShadowTwo = afOpen(n - 1) - afLow(n - 1)
        Else
            fLoShadowTwo = afClose(n - 1) - afLow(n - 1)
        End If
        If afClose(n - 1) < afOpen(n - 1) Then
            fUpShadowTwo = afHigh(n - 1) - afOpen(n - 1)
        Else
            fUpShadowTwo = afHigh(n - 1) - afClose(n - 1)
        End If
        If afClose(n) > afOpen(n) Then
            fLoShadowOne = afOpen(n) - afLow(n)
        Else
            fLoShadowOne = afClose(n) - afLow(n)
        End If
        If afClose(n) < afOpen(n) Then
            fUpShadowOne = afHigh(n) - afOpen(n)
        Else
            fUpShadowOne = afHigh(n) - afClose(n)
        End If
    End Sub

    ''' <summary>
    ''' Runs the pattern check chosen by lPattern, 1 to 9, on every candle from nStartRec to
    ''' nEndRec; other values still walk the range but emit nothing. A negative start exits at once.
    ''' Before each check it updates the body sizes of the current and two previous candles and a
    ''' rolling 7-candle mean of bodies.
    ''' </summary>
    Friend Sub GenerateCandleSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal lPattern As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afOpen() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim lCount As Integer
        Dim nCandleSize As Integer = 2
        Dim fAvBody As Single = 0
        Dim fPAvBody As Single = 0
        ' fAvBody is the mean body of the 7 candles before lInd. fPAvBody and fPPAvBody hold that
        ' mean as it stood one and two candles earlier, which makes them the means for candles
        ' lInd - 1 and lInd - 2.
        Dim fPPAvBody As Single = 0
        Dim fBodySize As Single = 0
        Dim fPBodySize As Single = 0
        ' Body sizes of lInd, lInd - 1 and lInd - 2, shifted along on each candle; they stay 0
        ' until enough candles have been seen.
        Dim fPPBodySize As Single = 0
        Dim fDif As Single = 0
        If nStartRec < 0 Then Exit Sub
        For lInd As Integer = nStartRec To nEndRec
            ' At nStartRec + 7 the mean is seeded from the 7 preceding candles, so every average
            ' is 0 before that candle.
            If lInd = nStartRec + 7 Then
                fAvBody = 0
                For lCount = 7 To 1 Step -1
                    Dim fBs As Single = Math.Abs(afClose(lInd - lCount) - afOpen(lInd - lCount))
                    fAvBody += fBs
                Next lCount
                fAvBody /= 7
            End If
            ' From then on the mean slides by one candle, adding the body that just joined the
            ' window and dropping the one 8 back. Example: a mean of 2 with entering body 3 and
            ' leaving body 1 becomes 2 + 2/7, about 2.29.
            If lInd > nStartRec + 7 Then
                fPPAvBody = fPAvBody
                fPAvBody = fAvBody
                Dim fBs As Single = Math.Abs(afClose(lInd - 1) - afOpen(lInd - 1))
                Dim fPBs As Single = Math.Abs(afClose(lInd - 8) - afOpen(lInd - 8))
                fAvBody += (fBs - fPBs) / 7
            End If
            fPPBodySize = fPBodySize
            fPBodySize = fBodySize
            fBodySize = Math.Abs(afClose(lInd) - afOpen(lInd))
            fDif = afHigh(lInd) - afLow(lInd)
            Select Case lPattern
                Case 1 'HAM
                    ' nCandleSize, here 2, is passed as lNHam, so this check needs two consecutive
                    ' higher or lower candles.
                    GenerateSignalsHAM(nStartRec, lInd, nCandleSize, fBodySize, fAvBody, fDif, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 2 'EL
                    GenerateSignalsEL(lInd, fBodySize, fAvBody, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 3 'MES
                    ' The three-candle checks get the sizes and means for lInd - 2 and lInd - 1,
                    ' since their conditions concern the first and middle candles.
                    GenerateSignalsMES(nStartRec, lInd, fPPBodySize, fPPAvBody, fPBodySize, fPAvBody, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 4 'DS
                    GenerateSignalsDS(nStartRec, lInd, fPPBodySize, fPPAvBody, fPBodySize, fPAvBody, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 5 'BH
                    GenerateSignalsBH(nStartRec, lInd, fBodySize, fAvBody, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 6 'CA
                    GenerateSignalsCA(nStartRec, lInd, fBodySize, fAvBody, fPBodySize, fPAvBody, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 7 'PL
                    GenerateSignalsPL(nStartRec, lInd, fBodySize, fAvBody, fPBodySize, fPAvBody, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 8 'IHM
                    GenerateSignalsIHM(nStartRec, lInd, fBodySize, fAvBody, fDif, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 9 'HMR
                    GenerateSignalsHMR(lInd, fBodySize, fAvBody, fPBodySize, fPAvBody, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
            End Select
        Next
    End Sub

End Module
