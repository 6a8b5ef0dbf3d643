' Computes a vote-count oscillator from the close, high and low. For each bar it checks 17 bullish
' and 17 bearish conditions drawn from common oscillators and seven Hull moving averages, giving a
' long value from 0 to 17 and a short value from -17 to 0. CalcIndicatorValue serves both callers:
' Plot asks it to draw two coloured histograms, and GetEntryFilterData asks only for the two
' arrays. RhinoHullMA supplies each Hull average. The per-bar colour is then chosen from the four
' display entries the constructor sets up.
Option Strict Off
Option Explicit On

Imports EldeLin

Public Class CRhinoSummary2
    Inherits [CIndicatorBase]

    '*******************************************************************************
    Public Sub New()
        Dim sName As String = "Rhino Summary 2"

        ' The four display arrays are parallel, so entry i names, colours, styles and sizes the
        ' i-th line. CalcIndicatorValue later reads manLineColor by these same positions: 0 Strong
        ' Buy, 1 Buy, 2 Sell and 3 Strong Sell.
        Dim sIndArray(3) As String
        Dim anIndColor(3) As Color
        Dim aeIndLineStyle(3) As enuLineStyle
	    Dim asmLineWidth(3) As Short

        sIndArray(0) = "Strong Buy"
        sIndArray(1) = "Buy"
        sIndArray(2) = "Sell"
        sIndArray(3) = "Strong Sell"
        anIndColor(0) = Color.Green
        anIndColor(1) = Color.LightGreen
        anIndColor(2) = Color.LightCoral
        anIndColor(3) = Color.Red
        aeIndLineStyle(0) = enuLineStyle.enuLineStyleSolid
        aeIndLineStyle(1) = enuLineStyle.enuLineStyleSolid
        aeIndLineStyle(2) = enuLineStyle.enuLineStyleSolid
        aeIndLineStyle(3) = enuLineStyle.enuLineStyleSolid
        asmLineWidth(0) = 3
        asmLineWidth(1) = 3
        asmLineWidth(2) = 3
        asmLineWidth(3) = 3

        ' Declares separate long and short output arrays, matching the flag that
        ' GetEntryFilterData reports.
        SeparateArrays = True

        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)

        Call InitializeDescription("Rhino Summary 2", "RhinoSummary2", sName)
        Call InitializeDisplaySettings(sIndArray.Length, sIndArray, anIndColor, aeIndLineStyle, asmLineWidth)
    End Sub

    '*******************************************************************************
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' No parameters are declared, so there is nothing to reject.
        Return True
    End Function

    '*******************************************************************************
    Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)
        ' These are passed ByRef and CalcIndicatorValue ReDims them to one slot per record. Plot
        ' ignores both them and the Boolean result.
        Dim afDummy1() As Single = Nothing
        Dim afDummy2() As Single = Nothing

        'This indicator does not permit signals to be generated
        Call CalcIndicatorValue(oDP, oIndicators, True, oPlot, afDummy1, afDummy2)
    End Sub

    '*******************************************************************************
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                oIndicators As CIndicatorLibBase, _
                                ByRef afLongIndicator() As Single, _
                                ByRef afShortIndicator() As Single, _
                                ByRef bSeperateArrays As Boolean) As Boolean


        ' Computes without plotting. If it fails, the separate-arrays flag is left as the caller
        ' passed it.
        If CalcIndicatorValue(oDP, oIndicators, False, Nothing, afLongIndicator, afShortIndicator) = False Then Return False
        bSeperateArrays = True
        Return True
    End Function

    '*******************************************************************************
    Public Function CalcIndicatorValue(ByVal oDP As CNSDPBase, _
                                oIndicators As CIndicatorLibBase, bPlot As Boolean, oPlot As CSystemPlotExBase, _
                                ByRef afLongIndicator() As Single, _
                                ByRef afShortIndicator() As Single) As Boolean


        ' NumRec is the bar count, so every per-bar array runs from 0 to NumRec - 1. With zero
        ' bars the ReDims give empty arrays and the vote loop does not run.
        Dim nLastRecNum As Integer = oDP.NumRec
        Dim afClose() As Single = oDP.ArrClose
        Dim afLow() As Single = oDP.ArrLow
        Dim afHigh() As Single = oDP.ArrHigh
        ' Both outputs are freshly allocated, so any arrays passed in are replaced and every slot
        ' starts at 0.
        ReDim afLongIndicator(nLastRecNum - 1)
        ReDim afShortIndicator(nLastRecNum- 1)
        Dim n As Integer
        Dim LongCnt As Integer
        Dim ShortCnt As Integer
        ' Per-bar colour values, filled in the vote loop and read only by the plotting calls.
        Dim anLongColor(nLastRecNum - 1) As Integer
        Dim anShortColor(nLastRecNum - 1) As Integer

        Dim afRSI() As Single
        Dim afSTO_K() As Single
        Dim afSTO_D() As Single
        Dim afCCI() As Single
        Dim afSMA5() As Single
        Dim afADX() As Single
        Dim afDMI_Plus() As Single
        Dim afWILLR() As Single
        Dim afMACD() As Single
        Dim afMomentum() As Single
        Dim afBullPower() As Single
        Dim afBearPower() As Single
        Dim afUltimateOS() As Single
        Dim tfHullMA5() As Single
        Dim tfHullMA10() As Single
        Dim tfHullMA20() As Single
        Dim tfHullMA30() As Single
        Dim tfHullMA50() As Single
        Dim tfHullMA100() As Single
        Dim tfHullMA200() As Single

        ' Every library call must succeed before any voting starts. The first failure returns
        ' False and leaves the output arrays allocated but all zero.
        If oIndicators.indRelStrengthIndex(0, nLastRecNum, afClose, 14, afRSI) = False Then Return False
        If oIndicators.indStochastic(0, nLastRecNum, afHigh, afLow, afClose, 14, 3, 3, afSTO_K, afSTO_D) = False Then Return False
        If oIndicators.indCCI(0, nLastRecNum, afHigh, afLow, afClose, 20, afCCI) = False Then Return False
        If oIndicators.indSimpleMovAvg(0, nLastRecNum, afClose, 5, afSMA5) = False Then Return False
        If oIndicators.indADX(0, nLastRecNum, afHigh, afLow, afClose, 14, afADX, afDMI_Plus, Nothing, Nothing) = False Then Return False
        If oIndicators.indWillR(0, nLastRecNum, afHigh, afLow, afClose, 14, afWILLR) = False Then Return False
        If oIndicators.indMACD(0, nLastRecNum, afClose, 12, 26, afMACD) = False Then Return False
        If oIndicators.indMomentum(0, nLastRecNum, afClose, 10, afMomentum) = False Then Return False
        If oIndicators.indBullPower(0, nLastRecNum, afHigh, afClose, 14, afBullPower) = False Then Return False
        If oIndicators.indBearPower(0, nLastRecNum, afLow, afClose, 14, afBearPower) = False Then Return False
        If oIndicators.indUltimateOscillator(0, nLastRecNum, afHigh, afLow, afClose, 7, 14, 28, afUltimateOS) = False Then Return False
        ' Seven Hull averages of the close, over 5 to 200 bars. Each call reads the close itself
        ' through oDP.
        If RhinoHullMA(oDP, oIndicators, 5, tfHullMA5) = False Then Return False
        If RhinoHullMA(oDP, oIndicators, 10, tfHullMA10) = False Then Return False
        If RhinoHullMA(oDP, oIndicators, 20, tfHullMA20) = False Then Return False
        If RhinoHullMA(oDP, oIndicators, 30, tfHullMA30) = False Then Return False
        If RhinoHullMA(oDP, oIndicators, 50, tfHullMA50) = False Then Return False
        If RhinoHullMA(oDP, oIndicators, 100, tfHullMA100) = False Then Return False
        If RhinoHullMA(oDP, oIndicators, 200, tfHullMA200) = False Then Return False
        For n = 0 To nLastRecNum - 1
            ' The counters are reset for each bar. Each side gains one point per condition, so it
            ' can reach at most 17.
            LongCnt = 0
            ShortCnt = 0
            If afRSI(n) > 60 Then LongCnt += 1
            If afSTO_K(n) <= 29 Then LongCnt += 1
            If afCCI(n) > 100 Then LongCnt += 1
            ' Counts only when the close is above the 5-bar average and ADX also exceeds 20. And
            ' evaluates both operands.
            If afClose(n) > afSMA5(n) And afADX(n) > 20 Then LongCnt += 1
            If afMACD(n) > 0.5 Then LongCnt += 1
            If afMomentum(n) > 105 Then LongCnt += 1
            If afWILLR(n) > -20 Then LongCnt += 1
            If afBullPower(n) > 2 Then LongCnt += 1
            If afBearPower(n) > 2 Then LongCnt += 1
            If afUltimateOS(n) > 60 Then LongCnt += 1

            ' All comparisons are strict, so a close exactly equal to a Hull average votes on
            ' neither side. The thresholds also leave gaps: for example, an RSI from 40 to 60
            ' counts for neither side.
            If afClose(n) > tfHullMA5(n) Then LongCnt += 1
            If afClose(n) > tfHullMA10(n) Then LongCnt += 1
            If afClose(n) > tfHullMA20(n) Then LongCnt += 1
            If afClose(n) > tfHullMA30(n) Then LongCnt += 1
            If afClose(n) > tfHullMA50(n) Then LongCnt += 1
            If afClose(n) > tfHullMA100(n) Then LongCnt += 1
            If afClose(n) > tfHullMA200(n) Then LongCnt += 1
            '*** Shorts ***
            If afRSI(n) < 40 Then ShortCnt += 1
            If afSTO_K(n) >= 80 Then ShortCnt += 1
            If afCCI(n) < -100 Then ShortCnt += 1
            If afClose(n) < afSMA5(n) And afADX(n) > 20 Then ShortCnt += 1
            If afMACD(n) < -0.5 Then ShortCnt += 1
            If afMomentum(n) < 95 Then ShortCnt += 1
            If afWILLR(n) < -80 Then ShortCnt += 1
            If afBullPower(n) < -2 Then ShortCnt += 1
            If afBearPower(n) < -2 Then ShortCnt += 1
            If afUltimateOS(n) < 40 Then ShortCnt += 1

            If afClose(n) < tfHullMA5(n) Then ShortCnt += 1
            If afClose(n) < tfHullMA10(n) Then ShortCnt += 1
            If afClose(n) < tfHullMA20(n) Then ShortCnt += 1
            If afClose(n) < tfHullMA30(n) Then ShortCnt += 1
            If afClose(n) < tfHullMA50(n) Then ShortCnt += 1
            If afClose(n) < tfHullMA100(n) Then ShortCnt += 1
            If afClose(n) < tfHullMA200(n) Then ShortCnt += 1


            ' Long votes are stored as they are and short votes are negated, so the short array
            ' holds values from -17 to 0. For example, 9 long and 3 short votes store 9 and -3.
            afLongIndicator(n) = LongCnt
            afShortIndicator(n) = -ShortCnt
            anShortColor(n) = manLineColor(2)
            ' A short bar gets the Strong Sell colour only at 9 or more short votes, since -9 <
            ' -8; otherwise it gets Sell. A long bar gets Strong Buy at 8 or more votes, otherwise
            ' Buy.
            If -ShortCnt < -8 Then anShortColor(n) = manLineColor(3)
            anLongColor(n) = manLineColor(1)
            If LongCnt >= 8 Then anLongColor(n) = manLineColor(0)
        Next n

        If bPlot Then
            ' Both histograms span all bars and use the first line's style and width. Each also
            ' receives the short and long arrays as its last two arguments, the same pair handed
            ' to PlotFullScaleAuto.
            Call oPlot.PlotFullHistogramWithColors(0, nLastRecNum - 1, 0, afLongIndicator, anLongColor, manLineStyle(0), LineWidth(0), afShortIndicator, afLongIndicator)
            Call oPlot.PlotFullHistogramWithColors(0, nLastRecNum - 1, 0, afShortIndicator, anShortColor, manLineStyle(0), LineWidth(0), afShortIndicator, afLongIndicator)
            Call oPlot.PlotFullScaleAuto(afShortIndicator, afLongIndicator)
        End If
        Return True

    End Function

    '*******************************************************************************
    Friend Function RhinoHullMA(ByVal oDP As CNSDPBase, _
                                     ByVal oIndicators As CIndicatorLibBase, _
                                         ByVal nPeriods As Integer, _
                                         ByRef afIndicator() As Single) As Boolean

        ' Builds a Hull average of the close. It subtracts the period-length WMA from twice the
        ' half-period WMA, then smooths that series with a WMA over the square root of the period.
        ' CInt rounds halves to even, so period 5 gives a half of 2 and a root of 2, period 20
        ' gives 10 and 4, and period 200 gives 100 and 14.
        Dim n, nLastRec As Integer
        Dim afClose() As Single
        Dim afWMA1() As Single
        Dim afWMA2() As Single
        Dim afHIHMA() As Single


        nLastRec = oDP.NumRec - 1
        afClose = oDP.ArrClose
        ReDim afWMA1(nLastRec)
        ReDim afWMA2(nLastRec)
        ReDim afHIHMA(nLastRec)
        ReDim afIndicator(nLastRec)

        If oIndicators.indWeightedMovAvg(0, oDP.NumRec, afClose, nPeriods, afWMA1) = False Then Return False
        If oIndicators.indWeightedMovAvg(0, oDP.NumRec, afClose, CInt(nPeriods / 2), afWMA2) = False Then Return False


        ' Bars before nPeriods - 1 keep the 0 from ReDim and still feed the final smoothing. With
        ' period 20, the raw series starts at bar 19.
        For n = nPeriods - 1 To nLastRec
            afHIHMA(n) = 2 * afWMA2(n) - afWMA1(n)
        Next n
        ' If any of the three WMA calls fails, this returns False, and CalcIndicatorValue stops at
        ' that point.
        If oIndicators.indWeightedMovAvg(0, oDP.NumRec, afHIHMA, CInt(Math.Sqrt(nPeriods)), afIndicator) = False Then Return False

        Return True
    End Function
End Class
