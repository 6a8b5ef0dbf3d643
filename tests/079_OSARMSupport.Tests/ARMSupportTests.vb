<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the ARM support library run as the host runs it (stubs/Host), on bars made here, one
''' daily bar a day from 2020-01-01 (rec 0). Expected records and levels were worked out by hand
''' where the text says so.
''' </summary>
Public Class ARMSupportTests

    ''' <summary>
    ''' Writes the bars (open, high, low, close) to a CSV file in the temp folder and returns its path.
    ''' </summary>
    Friend Shared Function WriteBars(ByVal sName As String, ByVal afBars As IEnumerable(Of Double())) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSARMSupportTests." & sName & ".csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim i As Integer = 0
        For Each afBar As Double() In afBars
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.##},{2:0.##},{3:0.##},{4:0.##},1000",
                                     New Date(2020, 1, 1).AddDays(i), afBar(0), afBar(1), afBar(2), afBar(3)))
            i += 1
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    ''' <summary>
    ''' Small-bodied bars at 100, a block bar up to 102 on rec 20, small bars at 102, a block bar down
    ''' to 100 on rec 40, small bars at 100 again (60 bars).
    ''' </summary>
    Private Shared Function BlockBars() As String
        Return WriteBars("blocks", Enumerable.Range(0, 60).Select(Function(i) If(i < 20, {100, 100.3, 99.9, 100.1},
            If(i = 20, {100, 102.1, 99.9, 102}, If(i < 40, {102, 102.3, 101.9, 102.1},
            If(i = 40, {102, 102.1, 99.9, 100}, New Double() {100, 100.3, 99.9, 100.1}))))))
    End Function

    ''' <summary>
    ''' Bars of range 1 at 100, a gap up to open 103 on rec 30 (prior high 100.5), bars at 103.5, a
    ''' gap down to open 100 on rec 60 (prior low 103), bars at 99.5 (80 bars).
    ''' </summary>
    Private Shared Function GapBars() As String
        Return WriteBars("gaps", Enumerable.Range(0, 80).Select(Function(i) If(i < 30, {100, 100.5, 99.5, 100},
            If(i = 30, {103, 104, 102.8, 103.8}, If(i < 60, {103.5, 104, 103, 103.5},
            If(i = 60, {100, 100.2, 99.2, 99.4}, New Double() {99.5, 100, 99, 99.5}))))))
    End Function

    ''' <summary>
    ''' Ordinary bars, a hammer on rec 10 (lower wick 1.2, body 0.4) and a shooting star on rec 25
    ''' (upper wick 1.2, body 0.4) (40 bars).
    ''' </summary>
    Private Shared Function WickBars() As String
        Return WriteBars("wicks", Enumerable.Range(0, 40).Select(Function(i) If(i = 10, {100, 100.5, 98.8, 100.4},
            If(i = 25, {100, 101.2, 99.5, 99.6}, New Double() {100, 100.6, 99.8, 100.2}))))
    End Function

    ''' <summary>
    ''' Bars of range 1 at 100 with one bar reaching 104 on rec 30 (50 bars).
    ''' </summary>
    Private Shared Function SpikeBars() As String
        Return WriteBars("spike", Enumerable.Range(0, 50).Select(Function(i) If(i = 30, {100, 104, 99.5, 100}, New Double() {100, 100.5, 99.5, 100})))
    End Function

    ''' <summary>
    ''' Closes up 1 a bar from 100 to 140 (rec 40), down to 100 (rec 80), up to 119; each bar spans
    ''' half a point either side of its close, so every true range, and the ATR, is 1.5.
    ''' </summary>
    Friend Shared Function TrendBars() As String
        Return WriteBars("trend", Enumerable.Range(0, 100).Select(Function(i)
                                                                      Dim c As Double = If(i <= 40, 100 + i, If(i <= 80, 140 - (i - 40), 100 + (i - 80)))
                                                                      Return New Double() {c, c + 0.5, If(i = 0, c - 1, c - 0.5), c}
                                                                  End Function))
    End Function

    ''' <summary>
    ''' A 40-bar sine wave of amplitude 8 around 100 rising 0.05 a bar (lows 93.1 at rec 30, 95.1 at
    ''' rec 70, 97.1 at rec 110...); each bar opens at the prior close and spans 0.4 beyond (200 bars).
    ''' </summary>
    Private Shared Function WaveBars() As String
        Dim fnClose As Func(Of Integer, Double) = Function(i) Math.Round(100 + 8 * Math.Sin(i * 2 * Math.PI / 40) + 0.05 * i, 2)
        Return WriteBars("waves", Enumerable.Range(0, 200).Select(Function(i)
                                                                      Dim c As Double = fnClose(i)
                                                                      Dim o As Double = If(i > 0, fnClose(i - 1), c)
                                                                      Return New Double() {o, Math.Max(o, c) + 0.4, Math.Min(o, c) - 0.4, c}
                                                                  End Function))
    End Function

    ''' <summary>
    ''' Runs Host.exe with these arguments and returns what it printed (lines end in vbLf); the exit
    ''' code must be nExpected.
    ''' </summary>
    Friend Shared Function Host(ByVal nExpected As Integer, ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(nExpected, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    Friend Shared Function HostRun(ByVal nExpected As Integer, ByVal sClass As String, ByVal sBars As String, ByVal ParamArray asParams() As String) As String
        Return Host(nExpected, {"run", GetType(CSystemsLib).Assembly.Location, sClass, sBars}.Concat(asParams).ToArray())
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal sBars As String, ByVal ParamArray asParams() As String) As String
        Return HostRun(0, sClass, sBars, asParams)
    End Function

    <Fact>
    Public Sub FireLongsBuysOnEveryBar()
        Dim sOut As String = Run("CSystemFRL", WickBars())
        Assert.Contains("CreateSignals: 40 signals", sOut)
        Assert.Contains("2020-01-01  rec    0  enuSignalsLong", sOut)
        Assert.Contains("2020-02-09  rec   39  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub BlockSystemSignalsOnBarsWithAStrongBody()
        ' Rec 20: body 2 of range 2.2 (at least 0.75 of it) above the 5-bar average body 0.48.
        Dim sOut As String = Run("CSystemBLOK", BlockBars())
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("2020-01-21  rec   20  enuSignalsLong", sOut)
        Assert.Contains("2020-02-10  rec   40  enuSignalsShort", sOut)
    End Sub

    <Fact>
    Public Sub GapBreakoutSignalsOnGapsOfMinToMaxAtrs()
        ' Rec 30 opens 2.5 above the prior high, the ATR there is about 1.4: 1.5 to 8 ATRs.
        Dim sOut As String = Run("CSystemGAPB", GapBars())
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("2020-01-31  rec   30  enuSignalsLong", sOut)
        Assert.Contains("2020-03-01  rec   60  enuSignalsShort", sOut)
    End Sub

    <Fact>
    Public Sub GapBreakoutIgnoresAGapBeyondTheMaxGapSize()
        Dim sOut As String = Run("CSystemGAPB", GapBars(), "Max Gap Size=1.6")
        Assert.Contains("CreateSignals: 0 signals", sOut)
    End Sub

    <Fact>
    Public Sub WickSystemBuysAHammerAndSellsAShootingStar()
        ' Hammer: lower wick 1.2 >= 2.5 x body 0.4, high 0.1 above the close <= 0.25 x range 1.7.
        Dim sOut As String = Run("CSystemWIKS", WickBars())
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("2020-01-11  rec   10  enuSignalsLong", sOut)
        Assert.Contains("2020-01-26  rec   25  enuSignalsShort", sOut)
    End Sub

    <Fact>
    Public Sub MarketTimingSystemSignalsWhenTheIndicatorTurnsBackIntoItsBand()
        ' The indicator starts at rec 28, its 10-bar band at rec 37. Rec 40: the indicator was 82 on
        ' rec 39, above the band's top 80.45 (average 73.5 of recs 31-40 plus their deviation
        ' 6.95), and falls to 80. Each signal is added once as a signal and once to the plot.
        Dim sOut As String = Run("CSystemMarketTiming", WaveBars(), "Periods=10", "Bandwidth=1")
        Assert.Contains("warm-up: 37 bars, signals from rec 37 on", sOut)
        Assert.Contains("CreateSignals: 92 signals" & vbLf & "  2020-02-10  rec   40  enuSignalsShort" & vbLf, sOut)
        Assert.Contains("2020-02-19  rec   49  enuSignalsLong", sOut)
        Assert.Contains("PlotFullIndicator recs 0..199", sOut)
    End Sub

    <Fact>
    Public Sub MarketTimingIndicatorScoresEachBarFromRec28()
        Dim sOut As String = Run("CMarketIndicator", WaveBars())
        Assert.Contains("  2020-01-28  0" & vbLf & "  2020-01-29  39" & vbLf & "  2020-01-30  30" & vbLf, sOut)
        Assert.Contains("  2020-02-09  82" & vbLf & "  2020-02-10  80" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub BadBarMarksTheBarsAroundAnOutsizedRange()
        ' Rec 30: high 104 less the prior low 99.5 is 4.5, over 3 ATRs of 1; rec 31: the prior high
        ' 104 less its low 99.5, over 3 x the ATR of rec 30.
        Dim sOut As String = Run("CBadBar", SpikeBars(), "Multiplier=3")
        Assert.Contains("  2020-01-30  0" & vbLf & "  2020-01-31  1" & vbLf & "  2020-02-01  1" & vbLf & "  2020-02-02  0" & vbLf, sOut)
        Assert.Equal(2, sOut.Split({"GetEntryFilterData"}, StringSplitOptions.None)(1).Split({"Plot:"}, StringSplitOptions.None)(0).Split({"  1" & vbLf}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub HigherLowScoresTheGapBetweenTheLastTwoLows()
        ' Lows 93.1 (rec 30) and 95.1 (rec 70): confirmed on rec 74 with a score of 2.
        Dim sOut As String = Run("CHigherLow", WaveBars())
        Assert.Contains("  2020-03-14  0" & vbLf & "  2020-03-15  2" & vbLf, sOut)
        Assert.Contains("  2020-04-24  2" & vbLf, sOut)
        Assert.Contains("PlotPriceLine rec 30 at 93.1 to rec 50 at 110.9", sOut)
        Assert.Contains("PlotPriceLine rec 70 at 95.1 to rec 74 at 97.23", sOut)
    End Sub

    <Fact>
    Public Sub HigherLowAnchoredNeedsALowerLowBefore()
        ' Every low of the wave is higher than the one before, so no anchored pattern is found.
        Dim sOut As String = Run("CHigherLow", WaveBars(), "Anchor=1")
        Assert.DoesNotContain("  2020-03-15  2", sOut)
        Assert.Contains("  2020-03-15  0", sOut)
    End Sub

    <Fact>
    Public Sub R2VRatioIsTheRangeOverTheAverageBarRange()
        ' Rising 1 a bar with bars of range 1: a 5-bar range of 5 over an average range of 1.
        Dim sOut As String = Run("CR2VRatio", TrendBars(), "Periods=5")
        Assert.Contains("  2020-01-04  0" & vbLf & "  2020-01-05  5" & vbLf & "  2020-01-06  5" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub TrailingProfitStopTrailsTheCloseByTheScoredCushion()
        ' The host's advisor scores are 0: cushion 2 x 2 - 1 = 3 ATRs = 4.5. Long from 120 (rec 20)
        ' trails the close up to 140 - 4.5; short from 134 (rec 46) down to 100 + 4.5.
        Dim sOut As String = Run("CStopsNSP_NNTrailingProfit", TrendBars())
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 120: exit 2020-02-15 (rec 45) at level 135.5 [enuStopProfitTrail]", sOut)
        Assert.Contains("short entry 2020-02-16 (rec 46) at 134: exit 2020-03-26 (rec 85) at level 104.5 [enuStopProfitTrail]", sOut)
        Assert.Contains("PlotPriceMultiPolyLine rec 20 at 115.5 to rec 21 at 115.5", sOut)
    End Sub

    <Fact>
    Public Sub TrailingProfitStopCushionNarrowsAsTheScoreRises()
        ' At score 100 the cushion is Max Cushion, 1 ATR = 1.5: the long from rec 20 trails 140 -
        ' 1.5 and exits on the close of 138 (rec 42).
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(TrendBars())
        Dim anScore(oDP.NumRec - 1) As Short
        For i As Integer = 0 To oDP.NumRec - 1
            anScore(i) = 100
        Next
        Dim tExit As New EldeLin.INSStops.TypeExitInfo
        tExit.nExitBar = oDP.NumRec - 1
        Call New CStopsNSP_NNTrailingProfit().CalculateExit(True, oDP, New OSIndi.CIndicatorLib(), 20, 120, True, anScore, anScore, tExit)
        Assert.Equal(42, tExit.nExitBar)
        Assert.Equal(138.5F, tExit.fCurrentLossLevel)
        Assert.Equal(126.0F, tExit.fThreshold)
    End Sub

End Class
