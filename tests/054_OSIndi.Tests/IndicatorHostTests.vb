''' <summary>
''' The indicators of this library as the host creates and runs them (stubs/Host list and run).
''' </summary>
Public Class IndicatorHostTests

    ''' <summary>
    ''' Runs Host.exe with these arguments and returns what it printed; the exit code must be 0.
    ''' </summary>
    Friend Shared Function Host(ByVal ParamArray asArgs() As String) As String
        Dim oOut As New IO.StringWriter()
        Dim oOld As IO.TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub ListNamesEveryIndicatorWithItsParametersSized()
        Dim oAssembly As Reflection.Assembly = GetType(CSimpleMovAvg).Assembly
        Dim sOut As String = Host("list", oAssembly.Location)
        Dim aoTypes() As Type = oAssembly.GetTypes().Where(Function(t) GetType(EldeLin.CIndicatorBase).IsAssignableFrom(t) AndAlso Not t.IsAbstract).ToArray()
        Assert.True(aoTypes.Length > 100)
        For Each oType As Type In aoTypes
            Assert.Matches("indicator\s+" & Text.RegularExpressions.Regex.Escape(oType.FullName) & "\s+""[^""]+""", sOut)
            Dim oInd As EldeLin.CIndicatorBase = CType(Activator.CreateInstance(oType), EldeLin.CIndicatorBase)
            Assert.Equal(oInd.NumParameters, oInd.ArrParameterValue.Length)
        Next
        Assert.Matches("OSIndi.CBollingerBands\s+""Bollinger Bands"" \(BOL\)\s+Periods = 20\s+Std. Dev. = 1.96", sOut)
    End Sub

    ''' <summary>
    ''' Eight bars made here: closes 10 11 12 11 13 14 13 15, highs one above and lows one below.
    ''' </summary>
    Private Shared Function EightBars() As String
        Dim sBars As String = IO.Path.Combine(IO.Path.GetTempPath(), "OSIndiTests.eight.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim afClose() As Single = {10, 11, 12, 11, 13, 14, 13, 15}
        For i As Integer = 0 To afClose.Length - 1
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), afClose(i), afClose(i) + 1, afClose(i) - 1))
        Next
        IO.File.WriteAllLines(sBars, oLines)
        Return sBars
    End Function

    <Fact>
    Public Sub WilliamsPercentRThroughTheHostIsOnTheScaleOfItsLines()
        ' 3 bars: bar 2 -100 * (13 - 12) / (13 - 9) = -25, bar 3 -100 * (13 - 11) / (13 - 10), bar
        ' 5 (high 15, low 10, close 14) -20; the -20 and -80 lines are on the same scale.
        Dim sOut As String = Host("run", GetType(CWILLR).Assembly.Location, "CWILLR", EightBars(), "Periods=3").Replace(vbCrLf, vbLf)
        Assert.Contains("2020-01-03  -25" & vbLf & "  2020-01-04  -66.6667" & vbLf, sOut)
        Assert.Contains("2020-01-06  -20" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub TrixIsTheRateOfChangeOfTheTripleAverage()
        ' EMA(3) three times over, seeded at the first close (k = 0.5): 10, 10.125, 10.4375,
        ' 10.6875 ...; TRIX = 100 * (T - T[1]) / T[1]: 1.25, 3.0864, 2.3952.
        Dim sOut As String = Host("run", GetType(CTrix).Assembly.Location, "CTrix", EightBars(), "Periods=3").Replace(vbCrLf, vbLf)
        Assert.Contains("2020-01-01  0" & vbLf & "  2020-01-02  1.25" & vbLf & "  2020-01-03  3.0864" & vbLf & "  2020-01-04  2.3952" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub TrixMomentumIsTheRateOfChangeOfTheTrixLine()
        ' TRIX 0, 1.25, 3.0864, 2.3952 (above): 100 * (3.0864 - 1.25) / 1.25 = 146.9136, then
        ' 100 * (2.3952 - 3.0864) / 3.0864 = -22.3952; the bar after a TRIX of 0 gets 0.
        Dim sOut As String = Host("run", GetType(CTrixMomentum).Assembly.Location, "CTrixMomentum", EightBars(), "Periods=3").Replace(vbCrLf, vbLf)
        Assert.Contains("2020-01-02  0" & vbLf & "  2020-01-03  146.9136" & vbLf & "  2020-01-04  -22.3952" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub VolumeAccumulationIsAPercentageOfThePeriodsVolume()
        ' (C - O) / (H - L) * V per bar: 1000, -1500, 1000, -1333.3, 5000 on volumes 1000, 3000,
        ' 2000, 4000, 5000; over 3 bars 500 / 6000, -1833.3 / 9000, 4666.7 / 11000 in percent.
        Dim sBars As String = IO.Path.Combine(IO.Path.GetTempPath(), "OSIndiTests.vacc.csv")
        IO.File.WriteAllLines(sBars, {"Date,Open,High,Low,Close,Volume", "2020-01-01,10,12,10,12,1000", "2020-01-02,12,13,11,11,3000",
                                      "2020-01-03,11,12,10,12,2000", "2020-01-04,11.5,12.5,11,11,4000", "2020-01-05,11,13,11,13,5000"})
        Dim sOut As String = Host("run", GetType(CVolAccumulation).Assembly.Location, "CVolAccumulation", sBars, "Periods=3").Replace(vbCrLf, vbLf)
        Assert.Contains("PlotFullIndicator recs 0..4" & vbLf & "    2020-01-01  0" & vbLf & "    2020-01-02  0" & vbLf & "    2020-01-03  8.3333" & vbLf &
                        "    2020-01-04  -20.3704" & vbLf & "    2020-01-05  42.4242" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Runs the indicator on ten daily bars (open = close, high and low half a point off) with the chart's strategy named (the voting engine's
    ''' blocks): MV2C at periods 1 and 3 goes short on 2024-01-05 (12), long on 2024-01-11 (10) and exits on 2024-01-12.
    ''' </summary>
    Private Shared Function WithChartStrategy(ByVal sIndicator As String, ByVal sBlocks As String, ByVal ParamArray asParams() As String) As String
        Return Host({"run", GetType(CSimpleMovAvg).Assembly.Location, sIndicator, StrategyBars(sIndicator),
                     "Chart Strategy=" & GetType(OSVotingEngine.CVotingEngineLib).Assembly.Location & ":" & sBlocks}.Concat(StrategyParams).Concat(asParams).ToArray())
    End Function

    ' The chart strategy's crossover: the 1-bar average over the 3-bar one.
    Private Shared ReadOnly StrategyParams() As String = {"MV2C.Enabled=True", "MV2C.Periods 1.DefaultValue=1", "MV2C.Periods 2.DefaultValue=3"}

    ' Ten bars in a folder of the indicator's own: closes 10 11 12 13 12 11 10 9 10 11, each high 0.5 above its close, each low 0.5 below 1 less.
    Private Shared Function StrategyBars(ByVal sIndicator As String) As String
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "OSIndiTests.strategy." & sIndicator)
        IO.Directory.CreateDirectory(sDir)
        IO.File.WriteAllLines(IO.Path.Combine(sDir, "bars.csv"), {"Date,Open,High,Low,Close,Volume"}.Concat({10, 11, 12, 13, 12, 11, 10, 9, 10, 11}.Select(
                              Function(n, i) String.Format("{0:yyyy-MM-dd},{1},{1}.5,{2}.5,{1},100", New Date(2024, 1, 1).AddDays(i + 2 * (i \ 5)), n, n - 1))))
        Return IO.Path.Combine(sDir, "bars.csv")
    End Function

    <Fact>
    Public Sub EquityCurveFollowsTheOrdersOfTheChartStrategy()
        Dim sOut As String = WithChartStrategy("CEquityCurve", "CBlockSystemTesting+CBlockVoting+CBlockStops", "Opening Balance=1000")
        Dim sCurve As String = sOut.Substring(sOut.IndexOf("PlotFullIndicator recs 0..9"))
        Assert.Contains("2024-01-05  1000" & vbLf, sCurve.Replace(vbCrLf, vbLf))
        ' All the equity goes into each trade: at its exit a long has made it exit / entry times itself, a short 2 - exit / entry.
        Dim oTrades = Text.RegularExpressions.Regex.Matches(sOut, "(Long|Short)\s+entry \S+\s+rec\s+\d+\s+(\S+)\s+exit (\S+)\s+rec\s+\d+\s+(\S+)")
        Assert.Equal(2, oTrades.Count)
        Dim fEquity As Double = 1000
        For Each oTrade As Text.RegularExpressions.Match In oTrades
            Dim fRatio As Double = Double.Parse(oTrade.Groups(4).Value, Globalization.CultureInfo.InvariantCulture) / Double.Parse(oTrade.Groups(2).Value, Globalization.CultureInfo.InvariantCulture)
            fEquity *= If(oTrade.Groups(1).Value = "Long", fRatio, 2 - fRatio)
            Dim sAtExit As String = Text.RegularExpressions.Regex.Match(sCurve, oTrade.Groups(3).Value & "  (\S+)").Groups(1).Value
            Assert.InRange(Double.Parse(sAtExit, Globalization.CultureInfo.InvariantCulture), fEquity - 0.001, fEquity + 0.001)
        Next
    End Sub

    <Fact>
    Public Sub EquityCurveChargesTheExitSlippageOnShortsAsOnLongs()
        Dim sOut As String = WithChartStrategy("CEquityCurve", "CBlockSystemTesting+CBlockVoting+CBlockStops", "Opening Balance=1000", "Exit Slippage=0.5")
        Dim sCurve As String = sOut.Substring(sOut.IndexOf("PlotFullIndicator recs 0..9"))
        ' Each trade buys equity / entry units; at its exit the slippage costs units * 0.5 whichever way the trade went.
        Dim oTrades = Text.RegularExpressions.Regex.Matches(sOut, "(Long|Short)\s+entry \S+\s+rec\s+\d+\s+(\S+)\s+exit (\S+)\s+rec\s+\d+\s+(\S+)")
        Assert.Equal(2, oTrades.Count)
        Dim fEquity As Double = 1000
        For Each oTrade As Text.RegularExpressions.Match In oTrades
            Dim fEntry As Double = Double.Parse(oTrade.Groups(2).Value, Globalization.CultureInfo.InvariantCulture)
            Dim fRatio As Double = Double.Parse(oTrade.Groups(4).Value, Globalization.CultureInfo.InvariantCulture) / fEntry
            fEquity = fEquity * If(oTrade.Groups(1).Value = "Long", fRatio, 2 - fRatio) - fEquity / fEntry * 0.5
            Dim sAtExit As String = Text.RegularExpressions.Regex.Match(sCurve, oTrade.Groups(3).Value & "  (\S+)").Groups(1).Value
            Assert.InRange(Double.Parse(sAtExit, Globalization.CultureInfo.InvariantCulture), fEquity - 0.01, fEquity + 0.01)
        Next
    End Sub

    <Fact>
    Public Sub MovingAverageCalculationCountsTheBarsItHolds()
        ' The bars' own calculation as indicators ask for it: 3 periods of the closes, 8 records.
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(EightBars())
        Dim oCalc As EldeLin.CCalculationsBase = oDP.GetDPCalculation(EldeLin.enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg, EldeLin.enuTerm.enuTermNone, New Single() {3, EldeLin.enuPrice.enuClose})
        Assert.Equal(8, oCalc.ArrayNumRec(0))
        Assert.Equal(11.0F, oCalc.ArraySingleData(0)(2), 3)
    End Sub

    <Fact>
    Public Sub TrendLineCalculationGivesEachBarTheLineMadeOnOrBeforeIt()
        ' 120 bars on two waves drifting down; a short-term upper line is made at bar 25 through the
        ' high of bar 7 and holds from that bar on, and a lower line at bar 59 through the low of bar 35.
        Dim sBars As String = IO.Path.Combine(IO.Path.GetTempPath(), "OSIndiTests.waves.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To 119
            Dim fClose As Double = 100 + 8 * Math.Sin(i / 7) + 5 * Math.Sin(i / 3.1) - 0.05 * i
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{1:0.00},1000", New Date(2020, 1, 1).AddDays(i), fClose, fClose + 1, fClose - 1))
        Next
        IO.File.WriteAllLines(sBars, oLines)
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(sBars)
        Dim oCalc As EldeLin.CCalculationsBase = oDP.GetDPCalculation(EldeLin.enuDPCalculationType.enuDPCalculationTypeTrendLines, EldeLin.enuTerm.enuTermShort, Nothing)
        Assert.Equal(120, oCalc.ArrayNumRec(0))
        Dim tUpper As EldeLin.tTrendLine = oCalc.TrendLineDataByRecord(True, 25)
        Assert.Equal(25, tUpper.nValid)
        Assert.Equal(7, tUpper.nStart)
        Assert.Equal(oDP.High(7), tUpper.fSlope * oDP.ArrTBO(7) + tUpper.fIntercept, 2)
        Dim tLower As EldeLin.tTrendLine = oCalc.TrendLineDataByRecord(False, 59)
        Assert.Equal(59, tLower.nValid)
        Assert.Equal(35, tLower.nStart)
        Assert.Equal(oDP.Low(35), tLower.fSlope * oDP.ArrTBO(35) + tLower.fIntercept, 2)
    End Sub

    <Fact>
    Public Sub VotedSignalsMarkTheVoteOfTheChartStrategy()
        ' The short at the high of its bar, the long at the low of its; the exit is not marked.
        Dim sOut As String = WithChartStrategy("CVotedSignalsInd", "CBlockSystemTesting+CBlockVoting").Replace(vbCrLf, vbLf)
        Assert.EndsWith("Plot:" & vbLf & "  PlotPriceSignals rec 4 at 12.5: enuSignalsShort" & vbLf & "  PlotPriceSignals rec 8 at 9.5: enuSignalsLong" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub VotedSignalsArePlacedAtTheLowOrHighOfTheirOwnBar()
        ' The vote line of the chart strategy above: the short at the high of bar 4 (12.5), the long at the low of bar 8 (9.5).
        Dim sBars As String = StrategyBars("CVotedSignalsInd")
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(sBars)
        Dim oVotes As EldeLin.CVoteLineBase = Global.Host.StrategyRun.VotingSignals(GetType(OSVotingEngine.CVotingEngineLib).Assembly.Location, "CBlockSystemTesting+CBlockVoting", oDP,
                                                                                    IO.Path.GetDirectoryName(sBars), IO.Path.ChangeExtension(sBars, ".ots"), StrategyParams)
        Dim oSignals As New OSUtility.CSignals()
        Assert.True(New CVotedSignalsInd().indVotedSignals(oDP, oVotes, oSignals))
        Assert.Equal(New Integer() {4, 8}, oSignals.ArrRecordNumbers)
        Assert.Equal(New Single() {12.5, 9.5}, oSignals.ArrPlotAtValues)
    End Sub

    <Fact>
    Public Sub BollingerBandsThroughTheHostMatchAHandComputation()
        ' The last five closes 13 7 11 9 10: the mean is 10 and the deviations 3 -3 1 -1 0 give a
        ' standard deviation of sqrt(20 / 5) = 2, so two deviations put the bands at 14 and 6. The
        ' library needs one bar more than the periods.
        Dim sBars As String = IO.Path.Combine(IO.Path.GetTempPath(), "OSIndiTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim afClose() As Single = {12, 13, 7, 11, 9, 10}
        For i As Integer = 0 To afClose.Length - 1
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), afClose(i), afClose(i) + 0.5, afClose(i) - 0.5))
        Next
        IO.File.WriteAllLines(sBars, oLines)

        Dim sOut As String = Host("run", GetType(CBollingerBands).Assembly.Location, "CBollingerBands", sBars, "Periods=5", "Std. Dev.=2")
        Assert.Contains("GetEntryFilterData: long, short", sOut)
        Assert.Contains("2020-01-06  14  6", sOut)
        ' The middle band is the 5-bar average.
        Assert.Matches("PlotPriceIndicator recs 0..5(\s+\S+\s+\S+){5}\s+2020-01-06  10\s", sOut)
    End Sub

End Class
