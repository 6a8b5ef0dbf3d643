' Generates long and short trend-reversal signals from a Time Series Forecast of closing prices,
' using crossings between a MACD computed on that forecast and an exponential average of the MACD.
' The constructor registers five parameters, two plot lines and optimization ranges with the base
' class. CreateSignals and CreatePlot both hand off to RunSignals; the plot path covers every
' record and draws as well. RunSignals reads parameters from mafParamValue by position, so the
' order set in the constructor fixes which value feeds which calculation. WarmupPeriod sets how
' many bars after the start are skipped before crossings are examined.
Option Explicit On

Imports System.Drawing
Imports EldeLin
Imports EldeLin.CEnumarations

Public Class CSystemTSFTR
    Inherits CSystemBase

    Public Sub New()
        Dim sDescription As String
        ' Two display lines: index 0 (green) draws the TSF in window 1, and index 1 (gray) draws
        ' the MACD-minus-signal histogram in window 2.
        Dim aclrColors(1) As Color
        Dim alnStyles(1) As EldeLin.enuLineStyle
        Dim asParamNames(4) As String
        Dim anParamTypes(4) As enuParamType
        Dim afDPValues(4) As Single
        Dim afOptIncrements(4) As Single
        Dim afOptEnds(4) As Single
        Dim afOptStarts(4) As Single
        Dim afMinValues(4) As Single
        Dim afMaxValues(4) As Single
        Dim abTrackParams(4) As Boolean

        sDescription = "The Time Series Forecast Reversal system generates long and short signals at valleys" _
            & " and peaks, respectively, of the Time Series Forecast indicator.  For long signals, the previous" _
            & " valley must record a lower TSF value; for short signals, the previous peak must record a higher" _
            & " TSF value.  The MAC-M system is applied to the TSF  indicator to find the trend reversals."

        aclrColors(0) = Color.Green
        aclrColors(1) = Color.Gray

        alnStyles(0) = enuLineStyle.enuLineStyleSolid
        alnStyles(1) = enuLineStyle.enuLineStyleSolid

        asParamNames(0) = "TSF Periods"
        asParamNames(1) = "MACD Periods"
        asParamNames(2) = "1st Moving Avg. Periods"
        asParamNames(3) = "2nd Moving Avg. Periods"
        asParamNames(4) = "Min. Bars Between Reversals"

        anParamTypes(0) = enuParamType.enuParamTypePeriod
        anParamTypes(1) = enuParamType.enuParamTypePeriod
        anParamTypes(2) = enuParamType.enuParamTypePeriod
        anParamTypes(3) = enuParamType.enuParamTypePeriod
        anParamTypes(4) = enuParamType.enuParamTypeInteger

        afDPValues(0) = 14.0#
        afDPValues(1) = 3.0#
        afDPValues(2) = 6.0#
        afDPValues(3) = 12.0#
        afDPValues(4) = 15.0#

        afOptStarts(0) = 4.0#
        afOptStarts(1) = 1.0#
        afOptStarts(2) = 3.0#
        afOptStarts(3) = 6.0#
        afOptStarts(4) = 1.0#

        afOptEnds(0) = 20.0#
        afOptEnds(1) = 15.0#
        afOptEnds(2) = 20.0#
        afOptEnds(3) = 34.0#
        afOptEnds(4) = 30.0#

        afOptIncrements(0) = 3.0#
        afOptIncrements(1) = 4.0#
        afOptIncrements(2) = 4.0#
        afOptIncrements(3) = 4.0#
        afOptIncrements(4) = 5.0#

        abTrackParams(0) = True
        abTrackParams(1) = True
        abTrackParams(2) = False
        abTrackParams(3) = False
        abTrackParams(4) = False

        ' Editing limits, separate from the optimization ranges above: every parameter is held
        ' between 1 and 50.
        afMinValues(0) = 1.0#
        afMinValues(1) = 1.0#
        afMinValues(2) = 1.0#
        afMinValues(3) = 1.0#
        afMinValues(4) = 1.0#

        afMaxValues(0) = 50.0#
        afMaxValues(1) = 50.0#
        afMaxValues(2) = 50.0#
        afMaxValues(3) = 50.0#
        afMaxValues(4) = 50.0#

        ' The counts passed here, 5 parameters and 2 lines, must match the arrays above, which are
        ' dimensioned to upper bounds 4 and 1.
        Call InitializeSystem(enuSystemClass.enuSystemClassTrend)
        Call InitializeDescription("Time Series Forecast Trend Reversal", "TSF-TR", sDescription)
        Call InitializeDisplaySettings(2, Nothing, aclrColors, alnStyles, Nothing)
        Call InitializeParameters(5, asParamNames, anParamTypes, afDPValues)
        Call InitializeParameterDisplaySettings(afMinValues, afMaxValues, Nothing, Nothing, Nothing, Nothing)
        Call InitializeOptimization(afOptStarts, afOptEnds, afOptIncrements, abTrackParams)

    End Sub

    ''' <summary>
    ''' Warm-up is the largest of the five parameter values, whatever each one means; with the
    ''' defaults 14, 3, 6, 12 and 15 it is 15 bars.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        WarmupPeriod = Math.Max(Math.Max(Math.Max(Math.Max(afMaxParm(0), afMaxParm(1)), _
            afMaxParm(2)), afMaxParm(3)), afMaxParm(4))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
       ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, _
       ByVal oIndicators As EldeLin.CIndicatorLibBase)

        ' Signal-only run over the requested range; nothing is drawn, so oPlot can be Nothing.
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, _
      ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)

        ' The plot run covers records 0 to NumRec - 1 and adds signals as well as drawing.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
      ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, _
      ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, _
      ByVal bPlot As Boolean)

        Dim afWork(2) As Single
        Dim afTSF() As Single
        Dim afMACD() As Single
        Dim afMACDSig() As Single
        Dim afHist() As Single
        Dim afBase() As Single
        Dim asTypes(2) As String
        Dim fLastMACD As Single
        Dim fLastMACDSig As Single
        Dim lLongPeak As Integer
        Dim lShortPeak As Integer
        Dim lRecToProcess As Integer
        Dim lIndex As Integer
        Dim lLastIndex As Integer
        Dim fLongIndicator As Single
        Dim fShortIndicator As Single
        Dim lMACryst As Integer
        Dim lMABCryst As Integer
        Dim lTSFCryst As Integer
        Dim lMACDCryst As Integer
        Dim lPeriodBetweenRev As Integer
        Dim nNumRecs As Integer

        ' Slots map by position: 0 is the TSF length, 1 the length of the exponential average
        ' applied to the MACD, 2 and 3 the two MACD lengths, and 4 the minimum bars between
        ' reversals.
        lTSFCryst = CInt(mafParamValue(0))
        lMACryst = CInt(mafParamValue(1))
        lMACDCryst = CInt(mafParamValue(2))
        lMABCryst = CInt(mafParamValue(3))
        lPeriodBetweenRev = CInt(mafParamValue(4))

        nNumRecs = nEndRec - nStartRec + 1

        ' Empty or inverted ranges, negative bounds and a signal-average length below 1 end the
        ' run with no signals and no plot.
        If nNumRecs <= 0 Or lMACryst < 1 Then
            Exit Sub
        End If
        If (nEndRec < 0) Then
            Exit Sub
        End If
        If (nStartRec < 0) Then
            Exit Sub
        End If
        If (nStartRec > nEndRec) Then
            Exit Sub
        End If
        ' Each stage feeds the next: TSF of the closes, MACD of the TSF, then an exponential
        ' average of the MACD as its signal line; if any indicator call reports failure, nothing
        ' is produced.
        If Not oIndicators.indTimeSeriesForecast(nStartRec, nEndRec, lTSFCryst, _
        oDP.ArrClose(), afTSF) Then Exit Sub

        If Not oIndicators.indMACD(nStartRec, nNumRecs, afTSF, lMACDCryst, lMABCryst, _
        afMACD) Then Exit Sub

        If Not oIndicators.indExpMovAvg(nStartRec, nNumRecs, afMACD, lMACryst, _
        afMACDSig) Then Exit Sub

        ' Scanning starts at nStartRec plus the warm-up, so with the defaults and nStartRec 0 the
        ' first bar examined is 15.
        lLastIndex = nStartRec + WarmupPeriod(mafParamValue)
        For lIndex = lLastIndex To nEndRec

            'System indicator
            If afMACD(lIndex) >= afMACDSig(lIndex) And fLastMACD <= fLastMACDSig Then

                'Long entry
                'Check if we crossed previous peak
                If lIndex > lLongPeak + lPeriodBetweenRev And lLongPeak > 0 And afTSF(lIndex) > fLongIndicator Then
                    ' A long needs an upward cross more than lPeriodBetweenRev bars after the
                    ' stored valley, with the TSF above that valley's value; because lLongPeak
                    ' must be above 0, the first upward cross only records a valley. Example:
                    ' valley at bar 40 with 10.0, gap 15, cross at bar 60 with TSF 10.3 gives a
                    ' long.
                    Call oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lIndex, afTSF(lIndex), enuPCDChartZone.enuChartZoneSystemPlot)
                End If

                'Find lowest value
                lLongPeak = Math.Max(0, lIndex - 1)
                ' The valley is the lower TSF of the bar before the cross and the cross bar, since
                ' the inner loop only visits lIndex; TSF(39) 10.2 and TSF(40) 10.0 store bar 40
                ' with 10.0, and ties keep the earlier bar.
                fLongIndicator = afTSF(lLongPeak)
                For lRecToProcess = Math.Max(0, lIndex - 1) + 1 To lIndex Step 1
                    'Find the last valley
                    If afTSF(lRecToProcess) < afTSF(lLongPeak) Then
                        lLongPeak = lRecToProcess
                        fLongIndicator = afTSF(lRecToProcess)
                    End If
                Next lRecToProcess

            ElseIf afMACD(lIndex) < afMACDSig(lIndex) And fLastMACD > fLastMACDSig Then

                'Short entry
                If lIndex > lShortPeak + lPeriodBetweenRev And lShortPeak > 0 And afTSF(lIndex) < fShortIndicator Then
                    ' Mirror of the long test: a downward cross more than lPeriodBetweenRev bars
                    ' past the stored peak, with the TSF below that peak's value.
                    Call oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lIndex, afTSF(lIndex), enuPCDChartZone.enuChartZoneSystemPlot)
                End If

                'Find highest value
                lShortPeak = Math.Max(0, lIndex - 1)
                ' The peak is the higher TSF of the previous bar and the cross bar, with the
                ' earlier bar winning ties.
                fShortIndicator = afTSF(lShortPeak)
                For lRecToProcess = Math.Max(0, lIndex - 1) + 1 To lIndex
                    'Find the last peak
                    If afTSF(lRecToProcess) > afTSF(lShortPeak) Then
                        lShortPeak = lRecToProcess
                        fShortIndicator = afTSF(lRecToProcess)
                    End If
                Next lRecToProcess
            End If

            ' Bars where the MACD equals its signal line leave the remembered pair unchanged, so
            ' the next cross is judged against the last bar where they differed. Both start at 0,
            ' so the first scanned bar with the MACD at or above its signal counts as an upward
            ' cross.
            If afMACD(lIndex) <> afMACDSig(lIndex) Then
                fLastMACD = afMACD(lIndex)
                fLastMACDSig = afMACDSig(lIndex)
            End If

        Next lIndex


        If bPlot Then

            'Plot data in window1
            lIndex = GetStartIndex(afTSF)
            ' If no TSF entry is positive, lIndex is the last index, and window 1 is skipped when
            ' that entry holds Single.MinValue.
            If afTSF(lIndex) <> Single.MinValue Then

                ' The scale runs from the TSF minimum, taken from its first valid entry on, to the
                ' maximum over the whole range.
                afWork(0) = oIndicators.indMin(nStartRec + lIndex, nNumRecs - lIndex, afTSF)
                afWork(1) = oIndicators.indMax(nStartRec, nNumRecs, afTSF)
                Call oPlot.PlotFullScaleCustom(enuPCDWindow.Window1, afWork, asTypes, afTSF, afTSF, True, _
                oPlot.Palette(enuPCDPalette.enuPalPrice))

                Call oPlot.PlotFullIndicator(nStartRec + lIndex, nEndRec, afTSF, _
                manLineColor(0), manLineStyle(0), manLineWidth(0), afTSF, afTSF)
                Call oPlot.PlotFullSignals(oSignals, afTSF, afTSF)

            End If
            'plot data in window 2
            lIndex = GetStartIndex(afMACD, True)
            ' ReDim to upper bound nEndRec gives nEndRec + 1 zeroed entries; afBase stays zero and
            ' serves as the histogram base.
            ReDim afBase(nEndRec)
            ReDim afHist(nEndRec)

            ' Each bar is the MACD minus its signal line, so 0.42 - 0.30 gives 0.12.
            For lRecToProcess = nStartRec To nEndRec
                afHist(lRecToProcess) = afMACD(lRecToProcess) - afMACDSig(lRecToProcess)
            Next lRecToProcess
            ' The histogram starts at the first nonzero MACD entry, found with bSigned so that
            ' negative values count.
            Call oPlot.PlotFullHistogram(nStartRec + lIndex, nEndRec, 0, afHist, _
            manLineColor(1), manLineStyle(1), manLineWidth(1), afBase, afHist)

        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first value above 0 and below 1E+20 (with bSigned, the first
    ''' nonzero value of either sign whose size is below 1E+20). If there is none, it returns the
    ''' last index; for an empty array it returns -1.
    ''' </summary>
    Private Function GetStartIndex(ByVal afData() As Single, Optional ByVal bSigned As Boolean = False) As Integer

        Dim lIndex As Integer
        Dim lMax As Integer

        lMax = afData.Length - 1

        'find first valid-positive value
        For lIndex = 0 To lMax
            ' Zero, very large and (without bSigned) negative values count as not yet valid, so
            ' an unsigned series starting below zero begins at its first positive value.
            If (afData(lIndex) > 0 OrElse (bSigned AndAlso afData(lIndex) < 0)) And Math.Abs(afData(lIndex)) < 1.0E+20 Then
                Exit For
            End If
        Next lIndex

        If lIndex > afData.Length - 1 Then lIndex = afData.Length - 1

        GetStartIndex = lIndex
    End Function
End Class
