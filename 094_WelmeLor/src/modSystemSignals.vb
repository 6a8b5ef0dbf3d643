' Turns price and indicator series into long and short signals, which are stored in a caller's
' CSignalsBase and, when bPlot is True, also drawn on a CSystemPlotBase. GenericPeak reacts when
' an indicator turns after crossing fixed levels. GenericDivergence compares the slope between
' successive indicator peaks or valleys with the slope of price over the same records.
' GenerateTrendLineSignals tests for bounces off, or breaks through, trend lines within a
' percentage band. GenerateCandleSignals keeps rolling average body sizes and sends each record to
' one of nine private pattern tests, each of which boxes its candles through Draw_CN_Rectangle;
' FLT_FLOOR marks records with no indicator value, and GetStartIndex and GenericDivergence skip
' leading records that hold it.
Option Explicit On
Option Strict On

Imports OSUtility
Imports EldeLin

Module modSystemSignals

    ''' <summary>
    ''' Lowest finite Single, compared by exact equality to tell records with no indicator value
    ''' apart from real ones.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -3.4028235E+38F
    ''' <summary>
    ''' Largest finite Single, the upper counterpart of FLT_FLOOR.
    ''' </summary>
    Public Const FLT_CEILING As Single = 3.4028235E+38F
    Public Const DEFAULT_DPZ As Single = 25

    ''' <summary>
    ''' Scans afIndicator from lStartrec+1 to lEndRec, comparing each value with the one before it.
    ''' A downward cross through fLevelLow arms a buy, and the long fires on the first record where
    ''' the previous value is under fLevelLow and the current value is higher. An upward cross
    ''' through fLevelHigh arms a sell, which fires on the first fall while the previous value is
    ''' above fLevelHigh. Each signal arms the opposite side at once. Example with levels 30 and 70
    ''' and values 35, 25, 22, 28: the drop from 35 to 25 arms the buy, 22 is still falling, and 28
    ''' gives a long at the fourth record.
    ''' </summary>
    Public Sub GenericPeak(ByVal lStartrec As Integer, ByVal lEndRec As Integer, ByVal fLevelLow As Single, ByVal fLevelHigh As Single, ByVal afIndicator() As Single, _
    ByVal oSignals As CSignalsBase)
        ' Holds the value of the previous record and is refreshed at the end of each pass; it is
        ' not a running maximum.
        Dim fPointMax As Single
        ' 0 while waiting or after re-arming, 1 after a long, 2 after a short; starts at 0 by
        ' default.
        Dim nState As Integer
        ' True until the first level cross, which may arm either side whatever nState holds.
        Dim bFirst As Boolean = True
        ' bMadeTrade blocks both signal branches on the record right after a signal, so two
        ' signals never come on consecutive records; every other branch clears it.
        Dim bBuy As Boolean = False, bSell As Boolean = False, bMadeTrade As Boolean = False
        Dim Ind As Integer
        bBuy = False
        bSell = False
        fPointMax = afIndicator(lStartrec)
        For Ind = lStartrec + 1 To lEndRec
            ' Long: buy armed, previous value below fLevelLow and current value above the previous
            ' one. The mark is placed at the current indicator value in the system plot zone.
            If Not bMadeTrade AndAlso bBuy AndAlso fPointMax < fLevelLow AndAlso afIndicator(Ind) > fPointMax Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, Ind, afIndicator(Ind), enuPCDChartZone.enuChartZoneSystemPlot)
                nState = 1
                bBuy = False
                ' Arming the sell here lets the next short fire without a fresh cross above
                ' fLevelHigh.
                bSell = True
                bMadeTrade = True
            ElseIf Not bMadeTrade AndAlso bSell AndAlso fPointMax > fLevelHigh AndAlso afIndicator(Ind) < fPointMax Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, Ind, afIndicator(Ind), enuPCDChartZone.enuChartZoneSystemPlot)
                nState = 2
                bBuy = True
                bSell = False
                bMadeTrade = True
            ElseIf fPointMax > fLevelLow AndAlso afIndicator(Ind) < fLevelLow Then
                If nState = 1 OrElse bFirst Then
                    nState = 0
                    bBuy = True
                    bFirst = False
                End If
                bMadeTrade = False
            ElseIf fPointMax < fLevelHigh AndAlso afIndicator(Ind) > fLevelHigh Then
                If nState = 2 OrElse bFirst Then
                    nState = 0
                    bSell = True
                    bFirst = False
                End If
                bMadeTrade = False
            Else
                bMadeTrade = False
            End If
            ' Must run after the branch tests, because they read the previous value.
            fPointMax = afIndicator(Ind)
        Next
    End Sub

    ''' <summary>
    ''' Reads anPeaks(j) and anValleys(j) as the index of the peak or valley in effect at record j,
    ''' with negative values meaning none, and acts each time that index changes. A short is
    ''' signalled at record j when four things hold: the new peak's ArrTBO is more than 5 past the
    ''' previous peak's, the indicator is lower at the new peak, the indicator slope is below
    ''' -fSlopeTolIndic, and the price slope is above fSlopeTolClose. Valleys mirror this with a
    ''' long. If Hidden.ini enables HiddenDivergence, peaks and valleys are swapped and each signal
    ''' direction is reversed. With bPlot, segments are gathered and drawn once at the end, on the
    ''' indicator panel and on price.
    ''' </summary>
    Public Sub GenericDivergence(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fSlopeTolIndic As Single, ByVal fSlopeTolClose As Single, ByRef anPeaks As Integer(), ByRef anValleys As Integer(), ByRef afPrice As Single(), _
     ByRef afIndicator As Single(), ByVal bPlot As Boolean, ByRef afMin As Single(), ByRef afMax As Single(), ByVal anLineColor As Integer(), ByVal anLineStyle As enuLineStyle(), ByVal anLineWidth As Short(), ByVal nLineIndex As Short, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
     ByVal oPlot As CSystemPlotBase)
        Dim fSlopeClose As Single

        Dim j As Integer
        Dim alTBO As Integer()
        Dim lNumD As Integer
        Dim lCEDate2Prev As Integer
        Dim lCEDate2 As Integer
        Dim lCVDate2Prev As Integer
        Dim lCVDate2 As Integer
        ' contaLine and contaLine2 count segments for the price and indicator drawings; they start
        ' at 0 and index the fixed buffers below.
        Dim ind As Integer, contaLine As Integer, aContaLine() As Integer, aContaLine2() As Integer, contaLine2 As Integer
        ' Each jagged buffer keeps segment starts in element (0) and segment ends in element (1);
        ' the 2-D arrays are filled from them just before drawing.
        Dim aaXIndic(,) As Single, aaYIndic(,) As Single, aafXIndic(1)() As Single, aafYIndic(1)() As Single
        Dim anLineWidth1() As Integer = Nothing, anLineColor1() As Short = Nothing
        Dim aafXIndic2(1)() As Single, aafYIndic2(1)() As Single
        Dim anLineWidth2() As Integer = Nothing, anLineColor2() As Short = Nothing
        Dim bHiddenDivergence As Boolean
        Dim sFileName As String
        ' The optional Hidden.ini in the user application folder switches on hidden divergence;
        ' without the file, bHiddenDivergence keeps its default of False.
        sFileName = OSUtility.modAppUtils.UserAppPath & "\Hidden.ini"
        If OSUtility.modAppUtils.FileExists(sFileName) Then
            bHiddenDivergence = CIni.LoadStringBooleanFromIni(sFileName, "HiddenDivergence", "Enable", False)
        End If
        ' Swapping makes the peak logic run on valleys and the reverse. Because both arrays are
        ' ByRef, the caller's variables are swapped too.
        If bHiddenDivergence Then
            Dim aIntAux2 As Integer() = anPeaks
            Dim aIntAux3 As Integer() = anValleys
            anPeaks = aIntAux3
            anValleys = aIntAux2
        End If


        ' -1 marks that there is no current or previous peak or valley yet.
        lCEDate2Prev = -1
        lCEDate2 = -1
        lCVDate2Prev = -1
        lCVDate2 = -1

        ' Tolerances are used as magnitudes, so the sign passed in has no effect; -0.2 and 0.2
        ' behave the same.
        fSlopeTolIndic = Math.Abs(fSlopeTolIndic)
        fSlopeTolClose = Math.Abs(fSlopeTolClose)

        ' ArrTBO gives each record's x position, and the slopes divide by differences in it. oDP
        ' must therefore also be a COTDPBase, or DirectCast throws.
        alTBO = DirectCast(oDP, COTDPBase).ArrTBO

        ' A range of fewer than 6 records ends the call with no signals or drawings.
        lNumD = lEndRec - lStartRec + 1
        If lNumD < 1 Then Return
        If lNumD < 6 Then Return

        ' Scanning starts 6 records past lStartRec and stops at the first real indicator value. If
        ' there is none, ind ends at lEndRec+1 and the main loop does not run.
        For ind = lStartRec + 5 + 1 To lEndRec
            If afIndicator(ind) <> modSystemSignals.FLT_FLOOR Then
                Exit For
            End If
        Next

        ' Seeds the current peak and valley from the first usable record, and their predecessors
        ' from the entries stored at those indices. This way the first change seen in the loop is
        ' compared with an earlier point.
        If ind <= lEndRec Then
            lCEDate2 = anPeaks(ind)
            lCVDate2 = anValleys(ind)
            If lCEDate2 > -1 Then lCEDate2Prev = anPeaks(lCEDate2)
            If lCVDate2 > -1 Then lCVDate2Prev = anValleys(lCVDate2)
        End If


        ' Buffers are sized to the record count and allocated only when drawing, which is why
        ' every write to them below sits behind a bPlot test.
        If bPlot Then
            ReDim aafXIndic(0)(lNumD - 1)
            ReDim aafYIndic(0)(lNumD - 1)
            ReDim aafXIndic(1)(lNumD - 1)
            ReDim aafYIndic(1)(lNumD - 1)
            ReDim aContaLine(lNumD - 1)
            ReDim anLineWidth1(lNumD - 1)
            ReDim anLineColor1(lNumD - 1)
            'Indicator
            ReDim aafXIndic2(0)(lNumD - 1)
            ReDim aafYIndic2(0)(lNumD - 1)
            ReDim aafXIndic2(1)(lNumD - 1)
            ReDim aafYIndic2(1)(lNumD - 1)
            ReDim aContaLine2(lNumD - 1)
            ReDim anLineWidth2(lNumD - 1)
            ReDim anLineColor2(lNumD - 1)
        End If

        ' Main pass; each record may complete a peak segment and a valley segment independently of
        ' each other.
        For j = ind To lEndRec
            ' A changed entry means a new peak; the old current peak becomes the previous one.
            If lCEDate2 <> anPeaks(j) Then
                lCEDate2Prev = lCEDate2
                lCEDate2 = anPeaks(j)
                If lCEDate2Prev >= 0 Then
                    'Divergence For Simulated Trading signals
                    If bPlot AndAlso lCVDate2 >= 0 AndAlso (afIndicator(lCVDate2) > -10 ^ 20 And afIndicator(lCVDate2) < 10 ^ 20 And _
                    afIndicator(lCEDate2) > -10 ^ 20 And afIndicator(lCEDate2) < 10 ^ 20) Then
                        ' Adds a plain connector from the current valley to the new peak in colour
                        ' nLineIndex. It is added only when both indicator values lie within
                        ' ±1e20, which also keeps FLT_FLOOR records out.
                        aafXIndic2(0)(contaLine2) = lCVDate2
                        aafYIndic2(0)(contaLine2) = afIndicator(lCVDate2)
                        aafXIndic2(1)(contaLine2) = lCEDate2
                        aafYIndic2(1)(contaLine2) = afIndicator(lCEDate2)
                        anLineWidth2(contaLine2) = 2
                        anLineColor2(contaLine2) = nLineIndex
                        contaLine2 += 1
                    End If

                    'Indicator Graph With Price
                    If alTBO(lCEDate2) - alTBO(lCEDate2Prev) > 5 Then
                        ' Needs the ArrTBO gap above and a lower indicator at the new peak.
                        ' Example: a previous peak at x 100 with indicator 70 and price 50, a new
                        ' peak at x 110 with indicator 60 and price 55, and tolerances 0.5 and
                        ' 0.1. The slopes are -1 and 0.5, both beyond tolerance, so a short is
                        ' signalled at record j, or a long with hidden divergence on.
                        If afIndicator(lCEDate2) < afIndicator(lCEDate2Prev) Then
                            'Slope of indicator
                            Dim fSlopeIndic As Single = (afIndicator(lCEDate2) - afIndicator(lCEDate2Prev)) / (alTBO(lCEDate2) - alTBO(lCEDate2Prev))
                            'Slope of price
                            fSlopeClose = (afPrice(lCEDate2) - afPrice(lCEDate2Prev)) / (alTBO(lCEDate2) - alTBO(lCEDate2Prev))
                            'Slope different and increase in price, doesn't matter how much close increased
                            If fSlopeIndic < -fSlopeTolIndic AndAlso fSlopeClose > fSlopeTolClose Then
                                'Hidden Divergence
                                If bHiddenDivergence Then
                                    ' The signal is placed at record j, where the new peak is
                                    ' first seen, at the peak's indicator value.
                                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, j, afIndicator(lCEDate2), enuPCDChartZone.enuChartZoneSystemPlot)
                                Else
                                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, j, afIndicator(lCEDate2), enuPCDChartZone.enuChartZoneSystemPlot)
                                End If
                                ' Divergence segments use colour nLineIndex+1: one on the
                                ' indicator between the two peaks, and one on price between the
                                ' same records.
                                If bPlot Then
                                    aafXIndic2(0)(contaLine2) = lCEDate2Prev
                                    aafYIndic2(0)(contaLine2) = afIndicator(lCEDate2Prev)
                                    aafXIndic2(1)(contaLine2) = lCEDate2
                                    aafYIndic2(1)(contaLine2) = afIndicator(lCEDate2)
                                    anLineWidth2(contaLine2) = 2
                                    anLineColor2(contaLine2) = CShort(nLineIndex + 1)
                                    contaLine2 += 1
                                    'Div trend
                                    aafXIndic(0)(contaLine) = lCEDate2Prev
                                    aafYIndic(0)(contaLine) = afPrice(lCEDate2Prev)
                                    aafXIndic(1)(contaLine) = lCEDate2
                                    aafYIndic(1)(contaLine) = afPrice(lCEDate2)
                                    anLineWidth1(contaLine) = 2
                                    anLineColor1(contaLine) = CShort(nLineIndex + 1)
                                    contaLine += 1
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Valleys mirror the peak handling, with connectors running from the current peak to
            ' the new valley.
            If lCVDate2 <> anValleys(j) Then
                lCVDate2Prev = lCVDate2
                lCVDate2 = anValleys(j)
                If lCVDate2Prev >= 0 Then
                    'Divergence For Simulated Trading signals
                    If bPlot AndAlso lCEDate2 >= 0 Then
                        ' Same ±1e20 range check as for peaks, keeping FLT_FLOOR values out of the
                        ' connector.
                        If afIndicator(lCVDate2) > -10 ^ 20 AndAlso afIndicator(lCVDate2) < 10 ^ 20 AndAlso _
                        afIndicator(lCEDate2) > -10 ^ 20 And afIndicator(lCEDate2) < 10 ^ 20 Then
                            aafXIndic2(0)(contaLine2) = lCEDate2
                            aafYIndic2(0)(contaLine2) = afIndicator(lCEDate2)
                            aafXIndic2(1)(contaLine2) = lCVDate2
                            aafYIndic2(1)(contaLine2) = afIndicator(lCVDate2)
                            anLineWidth2(contaLine2) = 2
                            anLineColor2(contaLine2) = nLineIndex
                            contaLine2 += 1
                        End If
                    End If

                    'Indicator Graph With Price
                    If alTBO(lCVDate2) - alTBO(lCVDate2Prev) > 5 Then
                        ' Bullish case: a higher indicator at the new valley while price falls
                        ' faster than -fSlopeTolClose. Example: an indicator going from 20 to 30
                        ' and a price going from 50 to 45 over a gap of 10 give slopes of 1 and
                        ' -0.5. With tolerances 0.5 and 0.1 this is a long, or a short with hidden
                        ' divergence on.
                        If afIndicator(lCVDate2) > afIndicator(lCVDate2Prev) Then
                            'Slope of indicator
                            Dim fSlopeIndic As Single = (afIndicator(lCVDate2) - afIndicator(lCVDate2Prev)) / (alTBO(lCVDate2) - alTBO(lCVDate2Prev))
                            'Slope of price
                            fSlopeClose = (afPrice(lCVDate2) - afPrice(lCVDate2Prev)) / (alTBO(lCVDate2) - alTBO(lCVDate2Prev))
                            'Slope different and decrease in price, doesn't matter how much close decreased
                            If fSlopeIndic > fSlopeTolIndic AndAlso fSlopeClose < -fSlopeTolClose Then
                                'Hidden Divergence
                                If bHiddenDivergence Then
                                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, j, afIndicator(lCVDate2), enuPCDChartZone.enuChartZoneSystemPlot)
                                Else
                                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, j, afIndicator(lCVDate2), enuPCDChartZone.enuChartZoneSystemPlot)
                                End If
                                If bPlot Then
                                    aafXIndic2(0)(contaLine2) = lCVDate2Prev
                                    aafYIndic2(0)(contaLine2) = afIndicator(lCVDate2Prev)
                                    aafXIndic2(1)(contaLine2) = lCVDate2
                                    aafYIndic2(1)(contaLine2) = afIndicator(lCVDate2)
                                    anLineWidth2(contaLine2) = 2
                                    anLineColor2(contaLine2) = CShort(nLineIndex + 1)
                                    contaLine2 += 1
                                    'Div trend
                                    aafXIndic(0)(contaLine) = lCVDate2Prev
                                    aafYIndic(0)(contaLine) = afPrice(lCVDate2Prev)
                                    aafXIndic(1)(contaLine) = lCVDate2
                                    aafYIndic(1)(contaLine) = afPrice(lCVDate2)
                                    anLineWidth1(contaLine) = 2
                                    anLineColor1(contaLine) = CShort(nLineIndex + 1)
                                    contaLine += 1
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' Segments in the jagged buffers are copied into row-per-segment arrays, with column 0 for
        ' the start and column 1 for the end. The per-segment arrays are trimmed to the segment
        ' count before each draw call.
        If bPlot Then
            If contaLine2 > 0 Then
                ReDim aaXIndic(contaLine2, 1)
                ReDim aaYIndic(contaLine2, 1)
                For j = 0 To contaLine2 - 1
                    aaXIndic(j, 0) = aafXIndic2(0)(j)
                    aaXIndic(j, 1) = aafXIndic2(1)(j)
                    aaYIndic(j, 0) = aafYIndic2(0)(j)
                    aaYIndic(j, 1) = aafYIndic2(1)(j)
                Next
                ReDim Preserve aContaLine2(contaLine2 - 1)
                ReDim Preserve anLineWidth2(contaLine2 - 1)
                ReDim Preserve anLineColor2(contaLine2 - 1)
                ' Draws the indicator-panel segments, scaled by afMin and afMax, together with the
                ' caller's colour, style and width arrays.
                oPlot.PlotFullMultiPolyLine(aaXIndic, aaYIndic, aContaLine2, anLineWidth2, anLineColor2, contaLine2, anLineColor, anLineStyle, anLineWidth, afMin, afMax)
            End If
            If contaLine > 0 Then
                ReDim aaXIndic(contaLine, 1)
                ReDim aaYIndic(contaLine, 1)
                For j = 0 To contaLine - 1
                    aaXIndic(j, 0) = aafXIndic(0)(j)
                    aaXIndic(j, 1) = aafXIndic(1)(j)
                    aaYIndic(j, 0) = aafYIndic(0)(j)
                    aaYIndic(j, 1) = aafYIndic(1)(j)
                Next
                ReDim Preserve aContaLine(contaLine - 1)
                ReDim Preserve anLineWidth1(contaLine - 1)
                ReDim Preserve anLineColor1(contaLine - 1)
                ' Draws the price-panel segments that join the prices at the divergence points.
                oPlot.PlotPriceMultiPolyLine(aaXIndic, aaYIndic, aContaLine, anLineWidth1, anLineColor1, contaLine, anLineColor, anLineStyle, anLineWidth)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks oDP for the trend-line calculation of enuTerm. ArrayIntegerData(0) and (1) give, per
    ''' record, the id of the current upper and lower line, and TrendLineData turns an id into a
    ''' start record, slope and intercept. A line's value at record i is
    ''' fSlope*ArrTBO(i)+fIntercept, and the band is fTBand percent of that value. Record i is
    ''' tested only when the previous record's low (support) or high (resistance) was within the
    ''' band of the line. Without bBreak, a move of more than a band away from the line gives a
    ''' bounce signal; with bBreak, a move through it does.
    ''' </summary>
    Public Sub GenerateTrendLineSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef oDP As COTDPBase, ByVal bBreak As Boolean, ByVal fTBand As Single, _
    ByVal enuTerm As enuTerm, ByRef oSignals As CSignalsBase, ByRef oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, _
    ByVal anLineWidth() As Short)
        Dim tLower As tTrendLine
        Dim tTopper As tTrendLine
        Dim trackData As CCalculationsBase
        Dim fTrendDPValue As Single
        Dim fBand As Single
        Dim fTrackPrice As Single
        Dim i As Integer
        Dim alTBO() As Integer
        ' -1 never matches a real id, so the first record loads both lines.
        Dim lCExDP As Integer = -1
        Dim lFExDP As Integer = -1
        Dim alCEBO() As Integer
        Dim alFEBO() As Integer
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        ' abPlot with lCursor, and bPlotDown with lCursorDOWN, record that a signal used the upper
        ' or lower drawing and the last record it reached; the band lines are drawn up to that
        ' record.
        Dim abPlot As Boolean = False
        Dim bPlotDown As Boolean = False
        Dim lCursor As Integer
        Dim lCursorDOWN As Integer
        Dim afExpected(0) As Single

        alTBO = oDP.ArrTBO

        trackData = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeTrendLines, enuTerm, afExpected)
        alCEBO = trackData.ArrayIntegerData(0)
        alFEBO = trackData.ArrayIntegerData(1)
        afHigh = DirectCast(oDP, CNSDPBase).ArrHigh
        afLow = DirectCast(oDP, CNSDPBase).ArrLow
        afClose = DirectCast(oDP, CNSDPBase).ArrClose

        ' Starts at lStartRec+1 because each test reads record i-1.
        For i = lStartRec + 1 To lEndRec
            If Not alCEBO Is Nothing Then
                ' When the upper-line id changes and a signal used the old line, that line is
                ' drawn first. It becomes three lines from its start record to lCursor: afHigh
                ' minus the band, afHigh, and afHigh plus the band, using colours, styles and
                ' widths 0 to 2. The band is the one computed most recently.
                If lCExDP <> alCEBO(i) Then
                    If abPlot Then
                        If bPlot Then
                            oPlot.PlotPriceLine(tTopper.nStart, afHigh(tTopper.nStart) - fBand, lCursor, afHigh(lCursor) - fBand, anLineColor(0), anLineStyle(0), anLineWidth(0))
                            oPlot.PlotPriceLine(tTopper.nStart, afHigh(tTopper.nStart), lCursor, afHigh(lCursor), anLineColor(1), anLineStyle(1), anLineWidth(1))
                            oPlot.PlotPriceLine(tTopper.nStart, afHigh(tTopper.nStart) + fBand, lCursor, afHigh(lCursor) + fBand, anLineColor(2), anLineStyle(2), anLineWidth(2))
                        End If
                        abPlot = False
                    End If
                    lCExDP = alCEBO(i)
                    tTopper = trackData.TrendLineData(True, lCExDP)
                End If
            End If

            If Not alFEBO Is Nothing Then
                ' A change of lower-line id mirrors this, drawing from afLow out to lCursorDOWN.
                If lFExDP <> alFEBO(i) Then
                    If bPlotDown Then
                        If bPlot Then
                            oPlot.PlotPriceLine(tLower.nStart, afLow(tLower.nStart) - fBand, lCursorDOWN, afLow(lCursorDOWN) - fBand, anLineColor(0), anLineStyle(0), anLineWidth(0))
                            oPlot.PlotPriceLine(tLower.nStart, afLow(tLower.nStart), lCursorDOWN, afLow(lCursorDOWN), anLineColor(1), anLineStyle(1), anLineWidth(1))
                            oPlot.PlotPriceLine(tLower.nStart, afLow(tLower.nStart) + fBand, lCursorDOWN, afLow(lCursorDOWN) + fBand, anLineColor(2), anLineStyle(2), anLineWidth(2))
                        End If
                        bPlotDown = False
                    End If
                    lFExDP = alFEBO(i)
                    tLower = trackData.TrendLineData(False, lFExDP)
                End If
            End If

            ' Only support lines that begin after lStartRec and slope upward are tested.
            If tLower.nStart > lStartRec Then
                If tLower.fSlope > 0 Then
                    'Signals based on support trendline
                    fTrendDPValue = (tLower.fSlope * alTBO(i - 1)) + tLower.fIntercept
                    ' Example: slope 0.5, intercept 100 and ArrTBO(i-1) 20 give a line of 110;
                    ' fTBand 2 gives a band of 2.2. A previous low of 111 is 1 away, inside the
                    ' band, so record i is tested. At ArrTBO(i) 21 the line is 110.5 with a band
                    ' of 2.21, and a low of 113 lies 2.5 above it, so a long is signalled when
                    ' bBreak is False.
                    fBand = (fTrendDPValue * fTBand) / 100
                    fTrackPrice = fTrendDPValue - afLow(i - 1)
                    ' The distance to the line on the previous record counts in either direction.
                    If fTrackPrice < 0 Then fTrackPrice *= -1
                    If fTrackPrice < fBand Then
                        fTrendDPValue = (tLower.fSlope * alTBO(i)) + tLower.fIntercept
                        fBand = (fTrendDPValue * fTBand) / 100
                        fTrackPrice = afLow(i) - fTrendDPValue
                        ' Bounce: the low is more than a band above the line; the mark is placed a
                        ' band below the low.
                        If Not bBreak AndAlso fTrackPrice > fBand Then
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, afLow(i) - fBand, enuPCDChartZone.enuChartZonePricePlot)
                            lCursorDOWN = i
                            bPlotDown = True
                        ElseIf bBreak AndAlso fTrackPrice < -fBand Then
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, i, afHigh(i) + fBand, enuPCDChartZone.enuChartZonePricePlot)
                            lCursor = i
                            abPlot = True
                        End If
                    End If
                End If
            End If

            If tTopper.nStart > lStartRec Then
                ' Only falling resistance lines are used, and distances are taken from afHigh.
                ' A current high more than a band below the line is a Sell;
                ' with bBreak, more than a band above it is a Buy.
                If tTopper.fSlope < 0 Then
                    'Signals based on resistance trendline
                    fTrendDPValue = (tTopper.fSlope * alTBO(i - 1)) + tTopper.fIntercept
                    fBand = (fTrendDPValue * fTBand) / 100
                    fTrackPrice = fTrendDPValue - afHigh(i - 1)
                    If fTrackPrice < 0 Then fTrackPrice *= -1
                    ' As with support, the current record is tested only when the previous high
                    ' was within the band of the line.
                    If fTrackPrice < fBand Then
                        fTrendDPValue = (tTopper.fSlope * alTBO(i)) + tTopper.fIntercept
                        fBand = (fTrendDPValue * fTBand) / 100
                        fTrackPrice = afHigh(i) - fTrendDPValue
                        ' The short mark is placed a band above the high, and the line is kept for
                        ' drawing up to record i.
                        If Not bBreak AndAlso fTrackPrice < -fBand Then
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, i, afHigh(i) + fBand, enuPCDChartZone.enuChartZonePricePlot)
                            lCursor = i
                            abPlot = True
                        ElseIf bBreak AndAlso fTrackPrice > fBand Then
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, afLow(i) - fBand, enuPCDChartZone.enuChartZonePricePlot)
                            lCursorDOWN = i
                            bPlotDown = True
                        End If
                    End If
                End If
            End If
        Next
        ' Lines still holding a signal when the loop ends are drawn here, lower first, with the
        ' band last computed.
        If bPlot Then
            If bPlotDown Then
                oPlot.PlotPriceLine(tLower.nStart, afLow(tLower.nStart) - fBand, lCursorDOWN, afLow(lCursorDOWN) - fBand, anLineColor(0), anLineStyle(0), anLineWidth(0))
                oPlot.PlotPriceLine(tLower.nStart, afLow(tLower.nStart), lCursorDOWN, afLow(lCursorDOWN), anLineColor(1), anLineStyle(1), anLineWidth(1))
                oPlot.PlotPriceLine(tLower.nStart, afLow(tLower.nStart) + fBand, lCursorDOWN, afLow(lCursorDOWN) + fBand, anLineColor(2), anLineStyle(2), anLineWidth(2))
            End If
            If abPlot Then
                oPlot.PlotPriceLine(tTopper.nStart, afHigh(tTopper.nStart) - fBand, lCursor, afHigh(lCursor) - fBand, anLineColor(0), anLineStyle(0), anLineWidth(0))
                oPlot.PlotPriceLine(tTopper.nStart, afHigh(tTopper.nStart), lCursor, afHigh(lCursor), anLineColor(1), anLineStyle(1), anLineWidth(1))
                oPlot.PlotPriceLine(tTopper.nStart, afHigh(tTopper.nStart) + fBand, lCursor, afHigh(lCursor) + fBand, anLineColor(2), anLineStyle(2), anLineWidth(2))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first element not equal to FLT_FLOOR. If every element is FLT_FLOOR
    ''' it returns the last index, and for an empty array it returns -1. Example: {FLT_FLOOR,
    ''' FLT_FLOOR, 5} gives 2.
    ''' </summary>
    Public Function GetStartIndex(ByRef afData() As Single) As Integer
        Dim i As Integer

        For i = 0 To afData.Length - 1
            If afData(i) <> modSystemSignals.FLT_FLOOR Then
                Exit For
            End If
        Next

        ' After a full pass i equals Length, so the result is clamped to the last index.
        If i > afData.Length - 1 Then
            Return afData.Length - 1
        End If
        Return i
    End Function
    ''' <summary>
    ''' Draws a box over the nCandleSize records ending at lInd, from the highest high to the lowest
    ''' low among them. Example: nCandleSize 3 and lInd 10 cover records 8 to 10; with nCandleSize 1
    ''' the box covers lInd alone. Records back to lInd-nCandleSize+1 must exist.
    ''' </summary>
    Private Sub Draw_CN_Rectangle(ByVal lInd As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nCandleSize As Integer, ByVal oPlot As CSystemPlotBase, _
    ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Dim x As Integer

        Dim fHigh As Single
        Dim fLow As Single

        fHigh = afHigh(lInd)
        fLow = afLow(lInd)

        For x = (lInd - nCandleSize + 1) To lInd - 1
            If afHigh(x) > fHigh Then fHigh = afHigh(x)
            If afLow(x) < fLow Then fLow = afLow(x)
        Next

        oPlot.PlotPriceEngulfRect((lInd - nCandleSize + 1), lInd, fHigh, fLow, nLineColor, nLineStyle, nLineWidth)
    End Sub

#Region "HammerExists"
    ''' <summary>
    ''' Runs only once the rolling average is primed (lInd past lStartRec+7) and at least lNHam
    ''' earlier records exist. The body must be at least a fifth of fAvgBody, and both open and
    ''' close must lie in the top third of the range fDif; with high 100 and range 9, both must
    ''' exceed 97. Then lNHam consecutive higher highs and higher lows give a short, while lNHam
    ''' consecutive lower highs and lower lows give a long.
    ''' </summary>
    Private Sub GenerateSignalsHAM(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal lNHam As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByVal fDif As Single, _
    ByRef afLow() As Single, ByRef afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, _
    ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim nCount As Integer
        Dim nCandleSize As Integer = 2

        If (lInd >= lNHam) AndAlso lInd > (lStartRec + 7) Then

            If Not fBodySize < (fAvgBody / 5) Then
                If (afOpen(lInd) > (afHigh(lInd) - fDif / 3)) AndAlso (afClose(lInd) > (afHigh(lInd) - fDif / 3)) Then
                    ' Setting nCount to lNHam+1 on a failed step ends the loop with nCount at
                    ' lNHam+2, so nCount equals lNHam only when every step passed.
                    For nCount = 0 To lNHam - 1
                        If Not (afHigh(lInd - nCount) > afHigh(lInd - nCount - 1) AndAlso afLow(lInd - nCount) > afLow(lInd - nCount - 1)) Then
                            nCount = lNHam + 1
                        End If
                    Next
                    If (nCount = lNHam) Then
                        oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                        If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                    End If

                    For nCount = 0 To lNHam - 1
                        If Not (afHigh(lInd - nCount) < afHigh(lInd - nCount - 1) AndAlso afLow(lInd - nCount) < afLow(lInd - nCount - 1)) Then
                            nCount = lNHam + 1
                        End If
                    Next
                    If (nCount = lNHam) Then
                        oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                        If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "EngulfingExists"
    ''' <summary>
    ''' Long when a white candle with a body above the average opens at or below the previous black
    ''' candle's close and closes at or above its open; the short is the mirror. The test runs for
    ''' any lInd above 0, so it also runs before the average is primed, while fAvgBody is still 0
    ''' and any nonzero body exceeds it.
    ''' </summary>
    Private Sub GenerateSignalsEL(ByVal lInd As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByRef afLow() As Single, ByRef afHigh() As Single, _
    ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
    ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim nCandleSize As Integer = 2

        If (lInd > 0) Then

            'Bullish Engulfing
            If (afClose(lInd) > afOpen(lInd)) And (fBodySize > fAvgBody) And (afClose(lInd - 1) < afOpen(lInd - 1)) And (afClose(lInd) >= (afOpen(lInd - 1))) And _
            (afOpen(lInd) <= afClose(lInd - 1)) Then

                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))

                'Bearish Engulfing
            ElseIf (afClose(lInd) < afOpen(lInd)) And (fBodySize > fAvgBody) And (afClose(lInd - 1) > afOpen(lInd - 1)) And (afClose(lInd) <= (afOpen(lInd - 1))) And _
            (afOpen(lInd) >= (afClose(lInd - 1))) Then

                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
            End If
        End If
    End Sub

#End Region

#Region "MorningEveningStarExists"
    ''' <summary>
    ''' Three-candle star tested only after lStartRec+9. Long: two records back, a black candle
    ''' whose body is above its average; on the previous record, a body under half its average lying
    ''' wholly below the first candle's open and close; and a current white candle closing above the
    ''' first body's midpoint. For example, a first open of 110 and close of 100 need a current
    ''' close above 105. The short is the mirror, and each earlier body is compared with the average
    ''' taken at its own record.
    ''' </summary>
    Private Sub GenerateSignalsMES(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal fP2BodySize As Single, ByVal fP2AvgBody As Single, ByVal fPBodySize As Single, ByVal fPAvgBody As Single, _
     ByRef afLow() As Single, ByRef afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, _
    ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)

        Dim nCandleSize As Integer = 3

        If (lInd > (lStartRec + 9)) Then
            'Morning Star
            If (afClose(lInd) > afOpen(lInd)) And (afClose(lInd - 2) < afOpen(lInd - 2)) And (fP2BodySize > fP2AvgBody) And (fPBodySize < (fPAvgBody / 2)) _
            And (afClose(lInd - 1) < afClose(lInd - 2)) And (afClose(lInd - 1) < afOpen(lInd - 2)) And (afOpen(lInd - 1) < afClose(lInd - 2)) _
            And (afOpen(lInd - 1) < afOpen(lInd - 2)) And (afClose(lInd) > ((afClose(lInd - 2) + afOpen(lInd - 2)) / 2)) Then

                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))

                'Evening Star
            ElseIf (afClose(lInd) < afOpen(lInd)) And (afClose(lInd - 2) > afOpen(lInd - 2)) And (fP2BodySize > fP2AvgBody) And (fPBodySize < (fPAvgBody / 2)) _
            And (afClose(lInd - 1) > afClose(lInd - 2)) And (afClose(lInd - 1) > afOpen(lInd - 2)) And (afOpen(lInd - 1) > afClose(lInd - 2)) _
            And (afOpen(lInd - 1) > afOpen(lInd - 2)) And (afClose(lInd) < ((afClose(lInd - 2) + afOpen(lInd - 2)) / 2)) Then

                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
            End If
        End If
    End Sub
#End Region

#Region "DojiStarExists"
    ''' <summary>
    ''' Like the star test, except that the middle body must be under a twentieth of its average.
    ''' The current candle's open and close must both lie above (long) or below (short) the middle
    ''' candle's open and close, rather than past the first body's midpoint.
    ''' </summary>
    Private Sub GenerateSignalsDS(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal fP2BodySize As Single, ByVal fP2AvgBody As Single, ByVal fPBodySize As Single, ByVal fPAvgBody As Single, _
    ByVal afLow() As Single, ByVal afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, _
    ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)

        Const nCandleSize As Integer = 3

        If (lInd > (lStartRec + 9)) Then
            'Bullish DojiStar and Morning Doji Star
            If (fP2BodySize > fP2AvgBody) AndAlso (afClose(lInd) > afOpen(lInd)) AndAlso (afClose(lInd - 2) < afOpen(lInd - 2)) AndAlso _
            (fPBodySize < (fPAvgBody / 20)) AndAlso (afClose(lInd - 1) < afClose(lInd - 2)) AndAlso (afClose(lInd - 1) < afOpen(lInd - 2)) AndAlso _
            (afOpen(lInd - 1) < afClose(lInd - 2)) AndAlso (afOpen(lInd - 1) < afOpen(lInd - 2)) AndAlso (afClose(lInd) > afClose(lInd - 1)) AndAlso _
            (afClose(lInd) > afOpen(lInd - 1)) AndAlso (afOpen(lInd) > afClose(lInd - 1)) AndAlso (afOpen(lInd) > afOpen(lInd - 1)) Then

                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))

                'Bearish DojiStar and Evening Doji Star
            ElseIf (fP2BodySize > fP2AvgBody) AndAlso (afClose(lInd) < afOpen(lInd)) AndAlso (afClose(lInd - 2) > afOpen(lInd - 2)) AndAlso _
            (fPBodySize < (fPAvgBody / 20)) AndAlso (afClose(lInd - 1) > afClose(lInd - 2)) AndAlso (afClose(lInd - 1) > afOpen(lInd - 2)) AndAlso _
            (afOpen(lInd - 1) > afClose(lInd - 2)) AndAlso (afOpen(lInd - 1) > afOpen(lInd - 2)) AndAlso (afClose(lInd) < afClose(lInd - 1)) AndAlso _
            (afClose(lInd) < afOpen(lInd - 1)) AndAlso (afOpen(lInd) < afClose(lInd - 1)) AndAlso (afOpen(lInd) < afOpen(lInd - 1)) Then

                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
            End If
        End If
    End Sub
#End Region

#Region "BearishHaramiExists"
    ''' <summary>
    ''' Long: a white candle opening exactly at its low, with a body of at least a fifth of the
    ''' average and an upper shadow of more than a fifth. Short: a black candle opening exactly at
    ''' its high, with a lower shadow of more than a fifth. Because the opens are compared with
    ''' exact equality, an open merely near the low or high does not count, and the box covers the
    ''' single candle.
    ''' </summary>
    Private Sub GenerateSignalsBH(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByVal afLow() As Single, ByVal afHigh() As Single, _
    ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, _
    ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)

        Dim nCandleSize As Integer = 1

        If (lInd > (lStartRec + 7)) Then
            'Bullish BearishHarami
            If (afClose(lInd) > afOpen(lInd) AndAlso Not fBodySize < (fAvgBody / 5) AndAlso afOpen(lInd) = afLow(lInd) AndAlso (afHigh(lInd) - afClose(lInd)) > (fAvgBody / 5)) Then

                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))

                'Bearish BearishHarami
            ElseIf afClose(lInd) < afOpen(lInd) AndAlso fBodySize >= fAvgBody / 5 AndAlso afOpen(lInd) = afHigh(lInd) AndAlso (afClose(lInd) - afLow(lInd)) > (fAvgBody / 5) Then

                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
            End If

        End If
    End Sub
#End Region

#Region "CounterattackExists"
    ''' <summary>
    ''' Opposite-coloured candles, both with bodies above their own averages, where the current
    ''' close lies within a twentieth of the previous body of the previous close. For example, a
    ''' previous body of 4 and close of 50 allow closes from 49.8 to 50.2. The colour of the current
    ''' candle sets the direction.
    ''' </summary>
    Private Sub GenerateSignalsCA(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByVal fPBodySize As Single, ByVal fPAvgBody As Single, _
    ByVal afLow() As Single, ByVal afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
    ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Const nCandleSize As Integer = 2

        If (lInd > (lStartRec + 8)) Then

            'Bullish Counterattack
            If (afClose(lInd) > afOpen(lInd)) And (fBodySize > fAvgBody) And (afClose(lInd - 1) < afOpen(lInd - 1)) And (fPBodySize > fPAvgBody) And _
            (afClose(lInd) >= (afClose(lInd - 1) - (fPBodySize / 20))) And (afClose(lInd) <= (afClose(lInd - 1) + (fPBodySize / 20))) Then

                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))

                'Bearish Counterattack
            ElseIf (afClose(lInd) < afOpen(lInd)) And (fBodySize > fAvgBody) And (afClose(lInd - 1) > afOpen(lInd - 1)) And (fPBodySize > fPAvgBody) And _
            (afClose(lInd) >= (afClose(lInd - 1) - (fPBodySize / 20))) And (afClose(lInd) <= (afClose(lInd - 1) + (fPBodySize / 20))) Then

                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
            End If
        End If
    End Sub

#End Region

#Region "PlugleExists"
    ''' <summary>
    ''' Long when a large white candle opens below the previous large black candle's close and
    ''' closes inside that body, above its close and below its open. Short when a large black candle
    ''' opens above the previous white close and closes inside that body.
    ''' </summary>
    Private Sub GenerateSignalsPL(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByVal fPBodySize As Single, ByVal fPAvgBody As Single, _
    ByVal afLow() As Single, ByVal afHigh() As Single, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
    ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Const nCandleSize As Integer = 2

        If (lInd > (lStartRec + 8)) Then

            'Bullish Plugle
            If (afClose(lInd) > afOpen(lInd)) AndAlso (fBodySize > fAvgBody) AndAlso (afClose(lInd - 1) < afOpen(lInd - 1)) AndAlso (fPBodySize > fPAvgBody) AndAlso _
            (afClose(lInd) < afOpen(lInd - 1)) AndAlso (afClose(lInd) > afClose(lInd - 1)) AndAlso (afOpen(lInd) < afClose(lInd - 1)) Then

                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))

                'Bearish Plugle
            ElseIf (afClose(lInd) < afOpen(lInd)) AndAlso (fBodySize > fAvgBody) AndAlso (afClose(lInd - 1) > afOpen(lInd - 1)) AndAlso (fPBodySize > fPAvgBody) AndAlso _
            (afOpen(lInd) > afClose(lInd - 1)) AndAlso (afClose(lInd) > afOpen(lInd - 1)) AndAlso (afClose(lInd) < afClose(lInd - 1)) Then

                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
            End If
        End If
    End Sub

#End Region

#Region "InvertedHammerExists"
    ''' <summary>
    ''' Both open and close must lie in the bottom third of the range fDif. The body size then sets
    ''' the direction: at least a fifth of the average gives a long, and anything smaller gives a
    ''' short.
    ''' </summary>
    Private Sub GenerateSignalsIHM(ByVal lStartRec As Integer, ByVal lInd As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByVal fDif As Single, ByVal afLow() As Single, ByVal afHigh() As Single, _
    ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, _
    ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Const nCandleSize As Integer = 2
        If (lInd > (lStartRec + 7)) Then

            'Bullish InvertedHammer
            If (Not fBodySize < (fAvgBody / 5)) And (afOpen(lInd) < (afLow(lInd) + (fDif / 3))) And (afClose(lInd) < (afLow(lInd) + (fDif / 3))) Then

                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))

                'Bearish InvertedHammer
            ElseIf (fBodySize < (fAvgBody / 5)) And (afOpen(lInd) < (afLow(lInd) + (fDif / 3))) And (afClose(lInd) < (afLow(lInd) + (fDif / 3))) Then

                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
            End If
        End If
    End Sub

#End Region

#Region "HangingManExists"
    ''' <summary>
    ''' Long when a white candle, with a body between a fifth of the average and the average, sits
    ''' inside the previous black candle's body, which itself exceeds its own average; the short is
    ''' the mirror, with a black candle inside a white one. While the average is still 0, fBodySize
    ''' &lt; fAvgBody cannot hold, so no signal comes before the average is primed.
    ''' </summary>
    Private Sub GenerateSignalsHMR(ByVal lInd As Integer, ByVal fBodySize As Single, ByVal fAvgBody As Single, ByVal fPBodySize As Single, ByVal fPAvgBody As Single, ByVal afLow() As Single, ByVal afHigh() As Single, _
    ByVal afOpen() As Single, ByVal afClose() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, _
    ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim nCandleSize As Integer = 2

        If (lInd > 0) Then
            'Bullish HangingMan
            If (afClose(lInd) > afOpen(lInd)) And (fBodySize < fAvgBody) And (Not fBodySize < (fAvgBody / 5)) And _
            (afClose(lInd - 1) < afOpen(lInd - 1)) And (fPBodySize > fPAvgBody) And (afClose(lInd) <= (afOpen(lInd - 1))) And _
            (afOpen(lInd) >= (afClose(lInd - 1))) Then

                oSignals.AddSignal(enuSignals.enuSignalsLong, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))

                'Bearish HangingMan
            ElseIf (afClose(lInd) < afOpen(lInd)) And (fBodySize < fAvgBody) And (Not fBodySize < (fAvgBody / 5)) And _
            (afClose(lInd - 1) > afOpen(lInd - 1)) And (fPBodySize > fPAvgBody) And (afClose(lInd) >= (afOpen(lInd - 1))) And _
            (afOpen(lInd) <= (afClose(lInd - 1))) Then

                oSignals.AddSignal(enuSignals.enuSignalsShort, lInd)
                If bPlot Then Draw_CN_Rectangle(lInd, afHigh, afLow, nCandleSize, oPlot, anLineColor(0), anLineStyle(0), anLineWidth(0))
            End If
        End If
    End Sub

#End Region

#Region "CandlePattern"
    ''' <summary>
    ''' Fills the signed body (close minus open, positive for a white candle) of record n and the
    ''' four before it, plus the upper and lower shadows of n, n-1 and n-2. Suffix One means record
    ''' n, Two means n-1, and so on, so n must be at least 4. The lower shadow is the smaller of
    ''' open and close minus the low, and the upper shadow is the high minus the larger. Example:
    ''' open 10, close 12, high 13 and low 9 give a body of 2, a lower shadow of 1 and an upper
    ''' shadow of 1.
    ''' </summary>
    Friend Sub CandleMeasurements(ByVal afOpen() As Single, ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, _
    ByRef fBodyOne As Single, ByRef fBodyTwo As Single, ByRef fBodyThree As Single, ByRef fBodyFour As Single, ByRef fBodyFive As Single, ByRef fUpShadowOne As Single, ByRef fUpShadowTwo As Single, ByRef fUpShadowThree As Single, _
    ByRef fLoShadowOne As Single, ByRef fLoShadowTwo As Single, ByRef fLoShadowThree As Single, ByVal n As Integer)
        fBodyFive = CSng(afClose(n - 4) - afOpen(n - 4))
        fBodyFour = CSng(afClose(n - 3) - afOpen(n - 3))
        fBodyThree = CSng(afClose(n - 2) - afOpen(n - 2))
        fBodyTwo = CSng(afClose(n - 1) - afOpen(n - 1))
        fBodyOne = CSng(afClose(n) - afOpen(n))

        If afClose(n - 2) > afOpen(n - 2) Then
            fLoShadowThree = CSng(CSng(afOpen(n - 2) - afLow(n - 2)))
        Else
            fLoShadowThree = CSng(CSng(afClose(n - 2) - afLow(n - 2)))
        End If
        If afClose(n - 2) < afOpen(n - 2) Then
            fUpShadowThree = CSng(CSng(afHigh(n - 2) - afOpen(n - 2)))
        Else
            fUpShadowThree = CSng(CSng(afHigh(n - 2) - afClose(n - 2)))
        End If

        If afClose(n - 1) > afOpen(n - 1) Then
            fLoShadowTwo = CSng(CSng(afOpen(n - 1) - afLow(n - 1)))
        Else
            fLoShadowTwo = CSng(CSng(afClose(n - 1) - afLow(n - 1)))
        End If
        If afClose(n - 1) < afOpen(n - 1) Then
            fUpShadowTwo = CSng(CSng(afHigh(n - 1) - afOpen(n - 1)))
        Else
            fUpShadowTwo = CSng(CSng(afHigh(n - 1) - afClose(n - 1)))
        End If

        If afClose(n) > afOpen(n) Then
            fLoShadowOne = CSng(afOpen(n) - afLow(n))
        Else
            fLoShadowOne = CSng(afClose(n) - afLow(n))
        End If
        If afClose(n) < afOpen(n) Then
            fUpShadowOne = CSng(afHigh(n) - afOpen(n))
        Else
            fUpShadowOne = CSng(afHigh(n) - afClose(n))
        End If
    End Sub

    ''' <summary>
    ''' Walks from nStartRec to nEndRec and runs the single pattern chosen by lPattern (1 to 9); any
    ''' other value signals nothing. fSumBody is the mean absolute body of the seven records before
    ''' lInd: it is first computed at nStartRec+7 and then slides by one record per step.
    ''' fSumBodyShift and fSumBodyShift2 keep the means from one and two steps earlier, so earlier
    ''' bodies are compared with their own windows; all means are 0 before nStartRec+7. Example:
    ''' bodies 1 to 7 give a mean of 4, and a next body of 8 adds (8-1)/7 to give 5, the mean of
    ''' bodies 2 to 8.
    ''' </summary>
    Friend Sub GenerateCandleSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal lPattern As Integer, _
    ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afOpen() As Single, ByRef oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
    ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)

        ' A negative start ends the call before any record is read.
        If nStartRec < 0 Then Exit Sub

        Dim i As Integer
        Dim lInd As Integer
        ' Number of consecutive higher or lower steps the hammer test checks.
        Dim nTrend As Integer = 2
        Dim fSumBody As Single = 0
        Dim fSumBodyShift As Single = 0
        Dim fSumBodyShift2 As Single = 0
        Dim fBodySize As Single = 0
        Dim fPBodySize As Single = 0
        Dim fP2BodySize As Single = 0
        Dim fDif As Single

        For lInd = nStartRec To nEndRec
            ' Priming step over the seven bodies before lInd. fBodySize doubles as the loop
            ' temporary and ends up holding the body of lInd-1, which the shift below then moves
            ' into fPBodySize.
            If lInd = (nStartRec + 7) Then
                fSumBody = 0
                For i = 7 To 1 Step -1
                    fBodySize = CSng(CSng(Math.Abs(afClose(lInd - i) - afOpen(lInd - i))))
                    fSumBody = fSumBody + fBodySize
                Next i
                fSumBody = CSng(fSumBody / 7)
            End If

            ' Sliding update: add the newest body (lInd-1) and drop the oldest (lInd-8), each
            ' divided by 7. The old means shift first, so they stay aligned with fPBodySize and
            ' fP2BodySize.
            If lInd > (nStartRec + 7) Then
                fSumBodyShift2 = fSumBodyShift
                fSumBodyShift = fSumBody
                fSumBody = fSumBody + CSng(CSng(((Math.Abs(afClose(lInd - 1) - afOpen(lInd - 1))) - (Math.Abs(afClose(lInd - 8) - afOpen(lInd - 8)))) / 7))
            End If

            ' Order matters here: the second-previous body takes the previous one before the
            ' previous body takes the last current one.
            fP2BodySize = fPBodySize
            fPBodySize = fBodySize
            fBodySize = CSng(CSng(Math.Abs(afClose(lInd) - afOpen(lInd))))

            ' Full range of the current candle, which the hammer and inverted hammer tests split
            ' into thirds.
            fDif = afHigh(lInd) - afLow(lInd)

            ' Patterns 3 and 4 receive the previous and second-previous bodies with their matching
            ' means; patterns 6, 7 and 9 receive the previous body with fSumBodyShift.
            Select Case lPattern
                Case 1 'Hammer
                    GenerateSignalsHAM(nStartRec, lInd, nTrend, fBodySize, fSumBody, fDif, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 2 'Engulfing
                    GenerateSignalsEL(lInd, fBodySize, fSumBody, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 3 ' Morning/Evening Star
                    GenerateSignalsMES(nStartRec, lInd, fP2BodySize, fSumBodyShift2, fPBodySize, fSumBodyShift, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 4 'Doji star Morning/Evening
                    GenerateSignalsDS(nStartRec, lInd, fP2BodySize, fSumBodyShift2, fPBodySize, fSumBodyShift, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 5 'Bearish Harami
                    GenerateSignalsBH(nStartRec, lInd, fBodySize, fSumBody, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 6 'Counterattack
                    GenerateSignalsCA(nStartRec, lInd, fBodySize, fSumBody, fPBodySize, fSumBodyShift, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 7 'Pugle
                    GenerateSignalsPL(nStartRec, lInd, fBodySize, fSumBody, fPBodySize, fSumBodyShift, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 8
                    GenerateSignalsIHM(nStartRec, lInd, fBodySize, fSumBody, fDif, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
                Case 9
                    GenerateSignalsHMR(lInd, fBodySize, fSumBody, fPBodySize, fSumBodyShift, afLow, afHigh, afOpen, afClose, oSignals, oPlot, bPlot, anLineColor, anLineStyle, anLineWidth)
            End Select
        Next lInd
    End Sub

#End Region
End Module
