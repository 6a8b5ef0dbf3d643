' Builds a market-mode oscillator from bar midpoints and offers it both as a chart and as
' entry-filter data. The chart has fixed lines at +1 and -1. The constructor registers four
' parameters, and their order fixes the ParameterValue indices 0 to 3 that Plot and
' GetEntryFilterData read back. Both of those methods average each bar's high and low and pass the
' result to indMarketMode, which does the whole calculation: a recursive filter, tracking of the
' filter's latest peak and trough, moving averages of all three, and a ratio scaled by the trend
' level. When indMarketMode returns False, Plot draws nothing and GetEntryFilterData returns
' False.
Imports System.Drawing
Imports EldeLin

Public Class CMarketMode
    Inherits CIndicatorBase

    ' ************************************************************************************************
    ' Market Mode Indicator
    ' ************************************************************************************************

    Public Sub New()

        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)

        Dim sDescription As String
        sDescription = "Market Mode Indicator"

        Dim sPlotLabels() As String = {"MMI", "Trend Up", "Trend Down", "Zero Line"}
        Dim lPlotColors() As Color = {Color.Blue, Color.Green, Color.Red, Color.Black}
        Dim lLineSyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, _
                                           enuLineStyle.enuLineStyleSolid, _
                                           enuLineStyle.enuLineStyleSolid, _
                                           enuLineStyle.enuLineStyleSolid}
        Dim lLineWidth() As Short = {1, 1, 1, 1}
        MyBase.InitializeDescription("Market Mode", "MMI", sDescription)
        MyBase.InitializeDisplaySettings(sPlotLabels.Length, sPlotLabels, lPlotColors, _
                                         lLineSyle, lLineWidth)

        Dim sParamName() As String = {"Min Periods", "Max Periods", "Trend Level", "Smoothing"}
        Dim lParamType() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}
        ' With the defaults, 15 and 25 periods give a centre of 20 bars in indMarketMode, the
        ' trend level is 0.25 and the final average is 20 bars; a smoothing of 0 turns that
        ' average off.
        Dim fParamValue() As Single = {15, 25, 0.25, 20}
        Dim fMinValue() As Single = {2.0, 10, 0.1, 0}
        Dim fMaxValue() As Single = {20, 50, 0.5, 50}
        MyBase.InitializeParameters(4, sParamName, lParamType, fParamValue)
        MyBase.InitializeParameterDisplaySettings(fMinValue, fMaxValue)

        Dim fMin() As Single = {2.0, 10, 0.1, 0}
        Dim fMax() As Single = {20, 50, 0.5, 50}
        Dim fStep() As Single = {1, 1, 0.1, 1}
        ' The optimization ranges match the display limits, but every parameter starts with
        ' optimization disabled.
        Dim bEnabled() As Boolean = {False, False, False, False}
        MyBase.InitializeOptimization(fMin, fMax, fStep, bEnabled)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Checks run in order and only the first failure's text is reported; a failed check
        ' reaches End Function without a Return, so the result is the Boolean default False.
        ' Requiring Max Periods above Min Periods keeps fBeta in indMarketMode positive.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Min Periods cannot be less than two (2)."
        ElseIf mafParamValue(1) < 3 Then
            sErrorDescription = "Max Periods cannot be less than three (3)."
        ElseIf mafParamValue(1) <= mafParamValue(0) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
        ElseIf mafParamValue(2) <= 0 Then
            sErrorDescription = "Trend Level must be positive."
        ElseIf mafParamValue(3) < 0 Then
            sErrorDescription = "Smoothing cannot be less than zero."
        Else
            Return True
        End If

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotExBase, _
                              ByVal oSignals As CVoteLineBase)

        Dim nMinPeriods As Integer = CInt(MyBase.ParameterValue(0))
        Dim nMaxPeriods As Integer = CInt(MyBase.ParameterValue(1))
        Dim fTrendCut As Single = CSng(MyBase.ParameterValue(2))
        Dim nSmoothing As Integer = CInt(MyBase.ParameterValue(3))

        ' Midpoint of each bar, e.g. high 10.4 and low 10.0 give 10.2; this series is the only
        ' price input to indMarketMode.
        Dim afHL2(oDP.NumRec - 1) As Single
        For lRec As Integer = 0 To oDP.NumRec - 1
            afHL2(lRec) = (oDP.ArrHigh(lRec) + oDP.ArrLow(lRec)) / 2
        Next

        Dim afMM(oDP.NumRec - 1) As Single
        Dim afLongMMI(oDP.NumRec - 1) As Single
        Dim afLongMMAvg(oDP.NumRec - 1) As Single
        Dim afShortMMI(oDP.NumRec - 1) As Single
        Dim afShortMMAvg(oDP.NumRec - 1) As Single

        ' afMM is resized and filled inside indMarketMode through its ByRef parameter, and bars
        ' before its warm-up start stay 0.
        If Not indMarketMode(oIndicators, 0, oDP.NumRec, nMinPeriods, nMaxPeriods, _
                             fTrendCut, nSmoothing, afHL2, afMM) Then Exit Sub

        For lRec As Integer = 0 To oDP.NumRec - 1
            ' The clamps keep the low series within -2 to -1.25 and the high series within 1.25 to
            ' 2. For example, an MMI of 0 gives -1.25 and 1.25, and -3 gives -2 and 1.25. Every
            ' plot call and the auto-scale call receive these same two arrays.
            afLongMMAvg(lRec) = CSng(Math.Max(Math.Min(afMM(lRec), -1.25), -2))
            afShortMMAvg(lRec) = CSng(Math.Min(Math.Max(afMM(lRec), 1.25), 2))
            ' Constant lines at +1 and -1 take the Trend Up and Trend Down colours; an MMI beyond
            ' them means the filter average has passed the trend-level share of its average peak
            ' or trough.
            afShortMMI(lRec) = 1
            afLongMMI(lRec) = -1
        Next lRec

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afMM, manLineColor(0), manLineStyle(0), manLineWidth(0), _
                                afLongMMAvg, afShortMMAvg)

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afShortMMI, manLineColor(1), manLineStyle(1), manLineWidth(1), _
                                afLongMMAvg, afShortMMAvg)

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongMMI, manLineColor(2), manLineStyle(2), manLineWidth(2), _
                                afLongMMAvg, afShortMMAvg)

        oPlot.PlotFullLine(0, 0, oDP.NumRec - 1, 0, manLineColor(3), manLineStyle(3), manLineWidth(3), _
                           afLongMMAvg, afShortMMAvg)

        oPlot.PlotFullScaleAuto(afLongMMAvg, afShortMMAvg)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean

        Dim nMinPeriods As Integer = CInt(MyBase.ParameterValue(0))
        Dim nMaxPeriods As Integer = CInt(MyBase.ParameterValue(1))
        Dim fTrendCut As Single = CSng(MyBase.ParameterValue(2))
        Dim nSmoothing As Integer = CInt(MyBase.ParameterValue(3))

        Dim afHL2(oDP.NumRec - 1) As Single
        For lRec As Integer = 0 To oDP.NumRec - 1
            afHL2(lRec) = (oDP.ArrHigh(lRec) + oDP.ArrLow(lRec)) / 2
        Next

        Dim afLongMMI(oDP.NumRec - 1) As Single
        Dim afLongMMAvg(oDP.NumRec - 1) As Single
        Dim afShortMMI(oDP.NumRec - 1) As Single
        Dim afShortMMAVG(oDP.NumRec - 1) As Single

        ' The caller's afLongIndicator is replaced by the MMI array, which indMarketMode resizes
        ' through ByRef.
        If Not indMarketMode(oIndicators, 0, oDP.NumRec, nMinPeriods, nMaxPeriods, _
                             fTrendCut, nSmoothing, afHL2, afLongIndicator) Then Return False

        bSeperateArrays = False
        ' Array assignment copies the reference, so both outputs are one and the same series,
        ' matching bSeperateArrays = False.
        afShortIndicator = afLongIndicator
        Return True

    End Function

    ' ==================================================================================================

    ''' <summary>
    ''' Find Market Mode
    ''' </summary>
    Public Function indMarketMode(ByVal oIndicators As CIndicatorLibBase, _
                                  ByVal lStartRec As Integer, _
                                  ByVal lNumRec As Integer, _
                                  ByVal nMinPer As Integer, _
                                  ByVal nMaxPer As Integer, _
                                  ByVal fTrendCut As Single, _
                                  ByVal nSmoothing As Integer, _
                                  ByRef afValues() As Single, _
                                  ByRef afMarketMode() As Single) As Boolean

        ' The output spans indices 0 to lStartRec + lNumRec - 1 and starts all zero, so bars
        ' before the warm-up start stay 0.
        ReDim afMarketMode(lStartRec + lNumRec - 1)

        Dim fBeta As Single
        Dim fAlpha As Single
        Dim fDelta As Single
        Dim fG1 As Single
        Dim fG2 As Single

        ' With the defaults 15 and 25: fDelta = 20, fBeta = 25/20 - 1 = 0.25, fG2 = cos(0.314) ≈
        ' 0.951, fG1 = 1/cos(0.157) ≈ 1.0125, and fAlpha ≈ 1.0125 - 0.159 ≈ 0.854. A wider spread
        ' around the same centre raises fBeta and lowers fAlpha.
        fDelta = CSng((nMinPer + nMaxPer) / 2)
        fBeta = CSng(nMaxPer / fDelta - 1)
        fG2 = CSng(Math.Cos(6.28 / fDelta))
        fG1 = CSng(1 / Math.Cos(12.56 * fBeta / fDelta))
        fAlpha = CSng((fG1) - (Math.Sqrt((fG1 * fG1) - 1)))

        Dim afFilt(lStartRec + lNumRec - 1) As Single
        Dim afMagPhase(lStartRec + lNumRec - 1) As Single
        Dim afPhasor(lStartRec + lNumRec - 1) As Single
        Dim afTrendFE(lStartRec + lNumRec - 1) As Single
        Dim afTrendFT(lStartRec + lNumRec - 1) As Single

        Dim afEMA(lStartRec + lNumRec - 1) As Single
        Dim afGMA(lStartRec + lNumRec - 1) As Single

        Dim nStart As Integer

        ' These guards run after the arrays are allocated. With the defaults, 50 records are
        ' needed, which also covers 2 * fDelta = 40.
        If lNumRec < 50 Then
            Return False
        End If

        If lNumRec < (2 * fDelta) Then
            Return False
        End If

        If nMinPer < 2 Then
            Return False
        End If

        If nMaxPer < 3 Then
            Return False
        End If

        ' The loop starts at index 2 or later because each step reads two earlier input and filter
        ' values.
        For i2 As Integer = Math.Max(2, lStartRec) To (lStartRec + lNumRec - 1)

            ' A two-pole recursive filter driven by the two-bar change in the input; earlier
            ' filter values that are still zero act as its starting state.
            afFilt(i2) = CSng(0.5 * (1 - fAlpha) * (afValues(i2) - afValues(i2 - 2)) + fG2 * (1 + fAlpha) * afFilt(i2 - 1) - fAlpha * afFilt(i2 - 2))

            ' A turn down marks the previous filter value as a peak, kept in afPhasor; a turn up
            ' marks it as a trough, kept in afMagPhase. Otherwise both carry forward, so each
            ' array holds the latest peak or trough seen, or 0 before the first one.
            If afFilt(i2) < afFilt(i2 - 1) And afFilt(i2 - 1) >= afFilt(i2 - 2) Then
                afPhasor(i2) = afFilt(i2 - 1)
                afMagPhase(i2) = afMagPhase(i2 - 1)
            ElseIf afFilt(i2) > afFilt(i2 - 1) And afFilt(i2 - 1) <= afFilt(i2 - 2) Then
                afMagPhase(i2) = afFilt(i2 - 1)
                afPhasor(i2) = afPhasor(i2 - 1)
            Else
                afPhasor(i2) = afPhasor(i2 - 1)
                afMagPhase(i2) = afMagPhase(i2 - 1)
            End If

        Next

        ' The filter is averaged over 2 * fDelta bars; the peak and trough series are averaged
        ' over a fixed 50 bars.
        oIndicators.indSimpleMovAvg(lStartRec, lNumRec, afFilt, CInt(2 * fDelta), afEMA)
        oIndicators.indSimpleMovAvg(lStartRec, lNumRec, afPhasor, 50, afTrendFE)
        oIndicators.indSimpleMovAvg(lStartRec, lNumRec, afMagPhase, 50, afTrendFT)

        ' The warm-up start is the largest of lStartRec, 50, both periods, the smoothing length
        ' and 2 * fDelta, which is 50 with the defaults.
        nStart = Math.Max(lStartRec, 50)
        nStart = Math.Max(nStart, Math.Max(nMinPer, nMaxPer))
        nStart = Math.Max(nStart, Math.Max(nSmoothing, CInt(2 * fDelta)))

        For i2 As Integer = nStart To (lStartRec + lNumRec - 1)

            ' A positive average is measured against the average peak and a negative one against
            ' the average trough, each scaled by fTrendCut. For example, afEMA 0.5 with peak
            ' average 2 and a cut of 0.25 gives 1, and afEMA -0.5 with trough average -2 gives -1;
            ' mixed signs give 0.
            If afEMA(i2) > 0 And afTrendFE(i2) > 0 Then
                afMarketMode(i2) = afEMA(i2) / (afTrendFE(i2) * fTrendCut)
            ElseIf afEMA(i2) < 0 And afTrendFT(i2) < 0 Then
                afMarketMode(i2) = -afEMA(i2) / (afTrendFT(i2) * fTrendCut)
            Else
                afMarketMode(i2) = 0
            End If

        Next

        ' Smooth data
        If nSmoothing > 0 Then
            ' The smoothed array replaces the caller's array through ByRef; a smoothing of 0 keeps
            ' the raw ratio.
            If Not oIndicators.indSimpleMovAvg(lStartRec, lNumRec, afMarketMode, nSmoothing, afGMA) Then Return False
            afMarketMode = afGMA
            Return True
        End If

        Return True

    End Function

End Class
