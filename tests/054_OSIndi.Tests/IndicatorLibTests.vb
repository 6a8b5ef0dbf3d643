''' <summary>
''' CIndicatorLib as systems call it, on eight bars whose values are worked out by hand:
''' closes 10 11 12 11 13 14 13 15, highs one above and lows one below the close.
''' </summary>
Public Class IndicatorLibTests

    Private ReadOnly mafClose() As Single = {10, 11, 12, 11, 13, 14, 13, 15}
    Private ReadOnly mafHigh() As Single = {11, 12, 13, 12, 14, 15, 14, 16}
    Private ReadOnly mafLow() As Single = {9, 10, 11, 10, 12, 13, 12, 14}
    Private ReadOnly moLib As New CIndicatorLib()

    Private Shared Sub AssertValues(ByVal afExpected() As Single, ByVal afActual() As Single, ByVal nFirst As Integer)
        For i As Integer = 0 To afExpected.Length - 1
            Assert.Equal(afExpected(i), afActual(nFirst + i), 3)
        Next
    End Sub

    <Fact>
    Public Sub SimpleMovingAverageAveragesTheLastPeriods()
        Dim afSMA() As Single = Nothing
        Assert.True(moLib.indSimpleMovAvg(0, 8, mafClose, 3, afSMA))
        ' Bars before the first full window hold 0.
        AssertValues(New Single() {0, 0, 11, 11.3333F, 12, 12.6667F, 13.3333F, 14}, afSMA, 0)
    End Sub

    <Fact>
    Public Sub SimpleMovingAverageFromALaterStartKeepsEarlierBars()
        Dim afSMA() As Single = {-1, -1, -1, -1, -1, -1, -1, -1}
        Assert.True(moLib.indSimpleMovAvg(3, 5, mafClose, 2, afSMA))
        ' The window starts at bar 3: (11 + 13) / 2 at bar 4; bars up to 3 keep what they held.
        AssertValues(New Single() {-1, -1, -1, -1, 12, 13.5F, 13.5F, 14}, afSMA, 0)
    End Sub

    <Fact>
    Public Sub ExponentialMovingAverageStartsAtTheFirstClose()
        Dim afEMA() As Single = Nothing
        Assert.True(moLib.indExpMovAvg(0, 8, mafClose, 3, afEMA))
        ' k = 2 / (3 + 1) = 0.5
        AssertValues(New Single() {10, 10.5F, 11.25F, 11.125F, 12.0625F, 13.03125F, 13.015625F, 14.0078125F}, afEMA, 0)
    End Sub

    <Fact>
    Public Sub ExponentialMovingAverageRefusesMorePeriodsThanBars()
        Dim afEMA() As Single = Nothing
        Assert.False(moLib.indExpMovAvg(0, 8, mafClose, 8, afEMA))
    End Sub

    <Fact>
    Public Sub MACDIsTheFastLessTheSlowAverage()
        Dim afMACD() As Single = Nothing
        Assert.True(moLib.indMACD(0, 8, mafClose, 2, 3, afMACD))
        ' EMA(2) 10, 10.6667, 11.5556 less EMA(3) 10, 10.5, 11.25
        AssertValues(New Single() {0, 0.16667F, 0.30556F, 0.06019F}, afMACD, 0)
    End Sub

    <Fact>
    Public Sub RSIUsesWildersAverages()
        Dim afRSI() As Single = Nothing
        Assert.True(moLib.indRelStrengthIndex(0, 8, mafClose, 3, afRSI))
        ' Changes +1 +1 -1: gains 2/3, losses 1/3, RS 2 -> 66.667; then +2: RS 5 -> 83.333; +1: RS 7.25 -> 87.879
        AssertValues(New Single() {0, 0, 0, 66.6667F, 83.3333F, 87.8788F}, afRSI, 0)
    End Sub

    <Fact>
    Public Sub BollingerBandsAreTwoPopulationDeviationsAroundTheAverage()
        Dim afUpper() As Single = Nothing, afDev() As Single = Nothing, afMid() As Single = Nothing, afLower() As Single = Nothing
        Assert.True(moLib.indBollingerBands(0, 8, mafClose, 3, 2, afUpper, afDev, afMid, afLower))
        ' Bar 2: 10 11 12, mean 11, deviation Sqrt(2/3) = 0.8165
        Assert.Equal(11.0F, afMid(2), 3)
        Assert.Equal(0.816497F, afDev(2), 3)
        Assert.Equal(12.633F, afUpper(2), 3)
        Assert.Equal(9.367F, afLower(2), 3)
        ' Bar 3: 11 12 11, deviation Sqrt(2/9) = 0.4714
        Assert.Equal(12.276F, afUpper(3), 3)
    End Sub

    <Fact>
    Public Sub AverageTrueRangeSmoothsTheTrueRangeTheWilderWay()
        Dim afATR() As Single = Nothing
        Assert.True(moLib.indWildersVolatility(0, 8, mafHigh, mafLow, mafClose, 3, afATR))
        ' True ranges 2 2 2 2 3 2: seed 2 at bar 2, then (2*2+2)/3, (2*2+3)/3, (2*2.3333+2)/3
        AssertValues(New Single() {0, 0, 2, 2, 2.3333F, 2.2222F}, afATR, 0)
    End Sub

    <Fact>
    Public Sub StochasticPlacesTheCloseInTheRange()
        Dim afK() As Single = Nothing, afD() As Single = Nothing
        Assert.True(moLib.indStochastic(0, 8, mafHigh, mafLow, mafClose, 3, 1, 2, afK, afD))
        ' Bar 2: (12 - 9) / (13 - 9) = 75%; bar 3: (11 - 10) / (13 - 10) = 33.3%; %D(2) = 54.17
        AssertValues(New Single() {75, 33.3333F, 75}, afK, 2)
        AssertValues(New Single() {54.1667F, 54.1667F}, afD, 3)
    End Sub

    <Fact>
    Public Sub WilliamsPercentRRunsFromMinusHundredAtTheLowToZeroAtTheHigh()
        Dim afWR() As Single = Nothing
        Assert.True(moLib.indWillR(0, 8, mafHigh, mafLow, mafClose, 3, afWR))
        ' Bar 2: -100 * (13 - 12) / (13 - 9); bar 3: -100 * (13 - 11) / (13 - 10)
        Assert.Equal(-25.0F, afWR(2), 3)
        Assert.Equal(-66.6667F, afWR(3), 3)
    End Sub

    <Fact>
    Public Sub CCIScalesByTheMeanDeviation()
        Dim afCCI() As Single = Nothing
        Assert.True(moLib.indCCI(0, 8, mafHigh, mafLow, mafClose, 3, afCCI))
        ' Typical prices 10 11 12: (12 - 11) / (0.015 * 2/3) = 100
        Assert.Equal(100.0F, afCCI(2), 3)
    End Sub

    <Fact>
    Public Sub ADXFollowsWildersDirectionalMovement()
        Dim afADX() As Single = Nothing, afADXR() As Single = Nothing, afPlus() As Single = Nothing, afMinus() As Single = Nothing
        Assert.True(moLib.indADX(0, 8, mafHigh, mafLow, mafClose, 2, afADX, afADXR, afPlus, afMinus))
        ' Bar 3: +DM 1, -DM 1 over TR 4 -> +DI = -DI = 25, DX 0; ADX = (100 + 0) / 2 = 50
        Assert.Equal(25.0F, afPlus(3), 3)
        Assert.Equal(25.0F, afMinus(3), 3)
        ' Bar 4: +DI 50, -DI 10, DX 66.67 -> ADX 58.33; bar 5: DX 80 -> ADX 69.17, ADXR (69.17 + 50) / 2
        AssertValues(New Single() {50, 58.3333F, 69.1667F}, afADX, 3)
        Assert.Equal(59.5833F, afADXR(5), 3)
    End Sub

    <Fact>
    Public Sub WilliamsPercentRLeavesTheArrayAloneWhenRefused()
        Dim afWR() As Single = {5, 5, 5, 5, 5, 5, 5, 5}
        Assert.False(moLib.indWillR(0, 8, mafHigh, mafLow, mafClose, 0, afWR))
        Assert.Equal(5.0F, afWR(7))
    End Sub

    <Fact>
    Public Sub ZigZagGivesAbsoluteBarsOfTheLastPeakAndValley()
        Dim anPeaks() As Integer = Nothing, anValleys() As Integer = Nothing
        ' From bar 2 with 10%: high 13 at bar 2 is a peak once the low reaches 10 at bar 3, the
        ' low 10 at bar 3 a valley once the high reaches 14 at bar 4, and so on.
        Assert.True(moLib.indZigZagOld(2, 6, mafHigh, mafLow, 10, anPeaks, anValleys))
        Assert.Equal(New Integer() {-1, 2, 2, 2, 5, 5}, anPeaks.Skip(2).ToArray())
        Assert.Equal(New Integer() {-1, -1, 3, 3, 3, 6}, anValleys.Skip(2).ToArray())
    End Sub

    <Fact>
    Public Sub SwingIndexIsPositiveWhenTheCloseRises()
        Dim afSI() As Single = Nothing
        ' C' 10, O' 9.5; C 11, O 10.5, H 11.5, L 10.2, limit 3: K 1.5, R 1.5 - 0.5 * 0.2 + 0.25 * 0.5 = 1.525,
        ' 50 * (1 + 0.5 * 0.5 + 0.25 * 0.5) / 1.525 * 1.5 / 3 = 22.541
        Assert.True(moLib.indSwingIndex(0, 2, New Single() {9.5F, 10.5F}, New Single() {10.5F, 11.5F}, New Single() {9, 10.2F}, New Single() {10, 11}, 3, afSI))
        Assert.Equal(22.541F, afSI(1), 3)
    End Sub

    <Fact>
    Public Sub BetaWindowLetsTheOldestChangeGoAcrossAGap()
        Dim afBeta() As Single = Nothing
        ' The target is flat while the reference moves, then moves twice the reference's percent;
        ' a 0 reference close at bar 5 makes bars 5 and 6 a gap. Once three changes have come in
        ' after it, the window of 3 holds only doubled moves, so Beta is 2.
        Dim afReference() As Single = {100, 100, 110, 99, 108.9F, 0, 100, 110, 99, 108.9F, 98.01F, 107.811F}
        Dim afTarget() As Single = {50, 50, 50, 50, 50, 50, 50, 60, 48, 57.6F, 46.08F, 55.296F}
        Assert.True(moLib.indBeta(0, 12, 3, afTarget, afReference, afBeta))
        AssertValues(New Single() {2, 2, 2}, afBeta, 9)
    End Sub

End Class
