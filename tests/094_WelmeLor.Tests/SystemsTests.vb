<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The systems of the library run as the host runs them (stubs/Host), on bars made here: flat at
''' 100 for 30 bars, up 1 a bar to 130 (rec 59), down 1 a bar to 90 (rec 99), up again to 120; every
''' bar spans half a point either side of its close. Expected records were worked out by hand.
''' </summary>
Public Class SystemsTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "WelmeLorTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 129
            fClose = If(i < 30, 100, If(i < 60, 100 + (i - 29), If(i < 100, 130 - (i - 59), 90 + (i - 99))))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    ''' <summary>
    ''' Runs Host.exe with these arguments and returns what it printed; the exit code must be 0.
    ''' </summary>
    Private Shared Function Host(ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Return Host({"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars()}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryAndEachSystemWithItsParameters()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+WelmeLor.CSystemsLib\s+ID 0, ""Fabrikam's Strategy Library""", sOut)
        Assert.Matches("system\s+WelmeLor.CSystemRSIC\s+""RSI Crossover"" \(RSIC\)\s+Periods = 14\s+Lower Level = 30\s+Upper Level = 70\s+line 1: RSI", sOut)
        Assert.Equal(72, Text.RegularExpressions.Regex.Matches(sOut, "(?m)^system ").Count)
    End Sub

    <Fact>
    Public Sub RsiCrossoverShortsAndBuysWhereTheRsiComesBackInsideItsLevels()
        ' Wilder RSI(14): 100 on the rise (the cross of 70 at rec 30 arms the short), 72.1 at rec 63,
        ' 66.5 at rec 64; 29.2 at rec 103, 34.3 at rec 104.
        Dim sOut As String = Run("CSystemRSIC")
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   64  enuSignalsShort", sOut)
        Assert.Contains("rec  104  enuSignalsLong", sOut)
        Assert.Contains("PlotFullIndicator recs 13..129", sOut)
    End Sub

    <Fact>
    Public Sub RsiCrossoverNeedsMoreBarsThanItsPeriod()
        Dim sOut As String = Run("CSystemRSIC", "Periods=130")
        Assert.Contains("CreateSignals: 0 signals", sOut)
        Assert.Contains("(nothing plotted)", sOut)
    End Sub

    <Fact>
    Public Sub RocBandCrossSignalsWhereTheRocReentersTheBand()
        ' ROC(10) = 100 * (C - C[10]) / C[10]: 128 against 122 is 4.9 at rec 61 (from 6.6), 93
        ' against 97 is -4.1 at rec 102 (from -6.1).
        Dim sOut As String = Run("CSystemROCX", "Periods=10", "Level=5")
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   61  enuSignalsShort", sOut)
        Assert.Contains("rec  102  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' The bars of MakeBars after 500 flat bars at 100 (from 2018-08-19), for the Floor Pivot
    ''' systems, whose warm-up is 500 bars: rec 500 is 2020-01-01.
    ''' </summary>
    Private Shared Function RunAfterHistory(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "WelmeLorTests.history.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = -500 To -1
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},100,100.5,99.5,100,1000", New Date(2020, 1, 1).AddDays(i)))
        Next
        oLines.AddRange(File.ReadAllLines(MakeBars()).Skip(1))
        File.WriteAllLines(sPath, oLines)
        Return Host({"run", GetType(CSystemsLib).Assembly.Location, sClass, sPath}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub FloorBreakFirstBuysWhereTheCloseCrossesR1OfThePreviousMonth()
        ' Sessions are months, each traded on the levels of the one before from its second bar on;
        ' the flat months leave a central range of 0, so February, the first session with one, only
        ' sets it. February (H 130.5, L 100.5,
        ' C 130) gives P 120.33 and S1 2P - H = 110.17, crossed by March's close 110 at rec 579;
        ' April (H 111.5, L 89.5, C 111) gives P 104 and R1 2P - L = 118.5, crossed by May's close
        ' 119 at rec 628.
        Dim sOut As String = RunAfterHistory("CSystemFloorBreakFirst").Replace(vbCrLf, vbLf)
        Assert.Matches("CreateSignals: 2 signals[^\n]*\n(?:[^\n]*\n)??  2020-03-20  rec  579  enuSignalsShort\n  2020-05-08  rec  628  enuSignalsLong\n", sOut)
    End Sub

    <Fact>
    Public Sub FloorBreakFirstWithUsePercentNeedsTheCentralRangeToNarrowEnough()
        ' The central range (T - B) is 10 from March and 7 from April: 40% narrowing asks below 6.
        ' February's range is wider than January's, so March trades nothing.
        Assert.Contains("CreateSignals: 0 signals", RunAfterHistory("CSystemFloorBreakFirst", "Use Percent=1", "Percent=40"))
        Dim sOut As String = RunAfterHistory("CSystemFloorBreakFirst", "Use Percent=1", "Percent=20")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec  628  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub RsiDivergenceBuysOnAHigherRsiValleyAgainstALowerClose()
        ' The 25% zigzag of the RSI confirms the valley at rec 99 (RSI 4.6, close 90) on rec 100;
        ' the valley before it is rec 13 (RSI 0, close 100): RSI slope 4.6 / 86 = 0.05 up against a
        ' close slope of -0.12. The Threshold parameter is the RSI slope tolerance.
        Dim sOut As String = Run("CSystemRSID")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec  100  enuSignalsLong", sOut)
        Assert.Contains("CreateSignals: 0 signals", Run("CSystemRSID", "Threshold=1"))
    End Sub

    <Fact>
    Public Sub WilliamsCrossoverShortsAndBuysWhereTheValueLeavesItsZones()
        ' %R(14) = -100 * (HH - C) / (HH - LL): -50 on the flat; at rec 60 -100 * 1.5 / 13 =
        ' -11.54, at rec 61 (close 128, LL 118.5) -100 * 2.5 / 12 = -20.83, down through -20: short.
        ' Rec 100 -88.46, rec 101 (HH 101.5) -100 * 9.5 / 12 = -79.17, up through -80: long.
        Dim sOut As String = Run("CSystemWLRC").Replace(vbCrLf, vbLf)
        Assert.Matches("CreateSignals: 2 signals[^\n]*\n  2020-03-02  rec   61  enuSignalsShort\n  2020-04-11  rec  101  enuSignalsLong\n", sOut)
        Assert.Contains("2020-01-14  -50" & vbLf, sOut)
        Assert.Contains("2020-03-01  -11.5385" & vbLf & "    2020-03-02  -20.8333" & vbLf, sOut)
        Assert.Contains("2020-04-10  -88.4615" & vbLf & "    2020-04-11  -79.1667" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub SarTrendReversedOnItsFirstBarStartsTheNextFromItsOwnExtreme()
        ' Long from rec 6, short at rec 11 (low 90), long again at rec 12, whose high of 111 passes
        ' the short's starting SAR of 110. That long starts at rec 12's low, 91, so rec 13 (low 108)
        ' keeps it.
        Dim afHigh() As Single = {101, 100, 97, 95, 93, 91, 102, 104, 106, 108, 110, 107, 111, 112, 113, 114}
        Dim afLow() As Single = {99, 97, 95, 93, 91, 89, 90, 100, 102, 104, 106, 90, 91, 108, 109, 110}
        Dim sBars As String = Path.Combine(Path.GetTempPath(), "WelmeLorTests.sar.csv")
        File.WriteAllLines(sBars, {"Date,Open,High,Low,Close,Volume"}.Concat(afHigh.Select(Function(f, i) String.Format(
            Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000", New Date(2020, 1, 1).AddDays(i), f - 1, f, afLow(i)))))
        Dim sOut As String = Host("run", GetType(CSystemsLib).Assembly.Location, "CSystemSAR", sBars).Replace(vbCrLf, vbLf)
        Assert.Matches("CreateSignals: 3 signals\n  2020-01-07  rec    6  enuSignalsLong\n  2020-01-12  rec   11  enuSignalsShort\n  2020-01-13  rec   12  enuSignalsLong\n", sOut)
    End Sub

    <Fact>
    Public Sub VolumeThrustBuysOnTheThirdRisingBarAsItSellsOnTheThirdFallingOne()
        ' Closes 100 on 1000 to rec 9, a trough at 98 on rec 11, then up a point a bar from rec 12
        ' with volume up 300 a bar from rec 13: recs 13, 14 and 15 beat the 10% tolerance.
        Dim afClose() As Single = {100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 99, 98, 99, 100, 101, 102, 103}
        Dim sBars As String = Path.Combine(Path.GetTempPath(), "WelmeLorTests.volt.csv")
        File.WriteAllLines(sBars, {"Date,Open,High,Low,Close,Volume"}.Concat(afClose.Select(Function(f, i) String.Format(
            Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},{4}", New Date(2020, 1, 1).AddDays(i), f, f + 0.5, f - 0.5, 1000 + 300 * Math.Max(0, i - 12)))))
        Dim sOut As String = Host("run", GetType(CSystemsLib).Assembly.Location, "CSystemVOLT", sBars).Replace(vbCrLf, vbLf)
        Assert.Matches("CreateSignals: 1 signals\n  2020-01-16  rec   15  enuSignalsLong\n", sOut)
    End Sub

    ''' <summary>
    ''' Bars for the divergence systems: flat at 100 for 30 bars, up 2 a bar to 140 (rec 49), down
    ''' 1 a bar to 125 (rec 64), up 0.6 a bar to 152 (rec 109), then down 1 a bar; each bar spans
    ''' half a point either side of its close. The second, higher price peak comes on a slower rise.
    ''' </summary>
    Private Shared Function MakeDivergenceBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "WelmeLorTests.divergence.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single = 100
        For i As Integer = 0 To 159
            If i >= 30 Then fClose += If(i < 50, 2, If(i < 65, -1, If(i < 110, 0.6F, -1)))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), Math.Round(fClose, 2), Math.Round(fClose + 0.5, 2), Math.Round(fClose - 0.5, 2)))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    <Fact>
    Public Sub TrixDivergenceShortsOnALowerTrixPeakAgainstAHigherClose()
        ' TRIX(9), the rate of change of the triple EMA, peaks at 1.4565 on rec 49 (close 140) and
        ' at 0.4206 on rec 101 (close 147.2); the 25% zigzag confirms the second peak on rec 113
        ' (0.3006), where the short is given.
        Dim sOut As String = Host("run", GetType(CSystemsLib).Assembly.Location, "CSystemTRXD", MakeDivergenceBars()).Replace(vbCrLf, vbLf)
        Assert.Matches("CreateSignals: 1 signals[^\n]*\n  2020-04-23  rec  113  enuSignalsShort\n", sOut)
        Assert.Contains("PlotPriceMultiPolyLine rec 49 at 140 to rec 101 at 147.2", sOut)
        Assert.Contains("2020-02-19  1.4565" & vbLf, sOut)
        Assert.Contains("2020-04-11  0.4206" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub MacdDivergenceAtItsDefaultsShortsOnALowerMacdPeak()
        ' MACD(12, 26) peaks at 9.12 on rec 50 and 3.89 on rec 109 while the close rises from 139
        ' to 152: a slope of -0.09 a bar. The defaults (0, 0) pass any falling slope; EMA Periods 9
        ' as the indicator slope tolerance passes none.
        Dim sOut As String = Host("run", GetType(CSystemsLib).Assembly.Location, "CSystemMACD", MakeDivergenceBars()).Replace(vbCrLf, vbLf)
        Assert.Contains("parameters: Fast Periods=12, Slow Periods=26, EMA Periods=0, Strength=0", sOut)
        Assert.Matches("CreateSignals: 1 signals[^\n]*\n  2020-04-24  rec  114  enuSignalsShort\n", sOut)
        Assert.Contains("PlotPriceMultiPolyLine rec 50 at 139 to rec 109 at 152", sOut)
        sOut = Host("run", GetType(CSystemsLib).Assembly.Location, "CSystemMACD", MakeDivergenceBars(), "EMA Periods=9")
        Assert.Contains("CreateSignals: 0 signals", sOut)
    End Sub

    <Fact>
    Public Sub VolumeAccumulationBreakoutSignalsBeyondFiftyPercentOfThePeriodsVolume()
        ' Bars of 100-101 closing at the high (+1) or the low (-1): ten alternating on 1000, five
        ' up on 3000, ten down on 2000. Over 5 bars: +-20, then rec 10 3000 / 7000 = 42.9, rec 11
        ' 5000 / 9000 = 55.6 (long), ... rec 18 -5000 / 11000 = -45.5, rec 19 -100 (short).
        Dim sBars As String = Path.Combine(Path.GetTempPath(), "WelmeLorTests.vapb.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To 24
            Dim bUp As Boolean = If(i < 10, i Mod 2 = 0, i < 15)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},101,100,{2},{3}",
                                     New Date(2020, 1, 1).AddDays(i), If(bUp, 100, 101), If(bUp, 101, 100), If(i < 10, 1000, If(i < 15, 3000, 2000))))
        Next
        File.WriteAllLines(sBars, oLines)
        Dim sOut As String = Host("run", GetType(CSystemsLib).Assembly.Location, "CSystemVAPB", sBars, "Periods=5").Replace(vbCrLf, vbLf)
        Assert.Matches("CreateSignals: 2 signals[^\n]*\n  2020-01-12  rec   11  enuSignalsLong\n  2020-01-20  rec   19  enuSignalsShort\n", sOut)
        Assert.Contains("2020-01-10  -20" & vbLf & "    2020-01-11  42.8571" & vbLf & "    2020-01-12  55.5556" & vbLf, sOut)
        Assert.Contains("2020-01-19  -45.4545" & vbLf & "    2020-01-20  -100" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Run on the host's bars, data provider and indicator library: the flat start pierces both
    ''' bands (both at the EMA(20), 100, the standard error being 0), the first rising bar
    ''' re-enters the lower one (long, rec 30), the fall re-enters the upper one (short, rec 63).
    ''' Each signal sits in the price pane on the band it came back inside (99.67 at rec 30), not
    ''' at the standard error (0.21).
    ''' </summary>
    <Fact>
    Public Sub KirshenbaumBandPlotsEachSignalOnTheBandItReenters()
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(MakeBars())
        Dim oIndicators As New OSIndi.CIndicatorLib()
        Dim oSignals As New OSUtility.CSignals()
        Dim afEMA() As Single = Nothing, afStdErr() As Single = Nothing
        Assert.True(oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 20, afEMA))
        Assert.True(oIndicators.indStdErrReg(0, oDP.NumRec, oDP.ArrClose, 20, afStdErr))

        Call New CSystemKBAND().CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators)

        Assert.Equal({30, 63, 103}, oSignals.ArrRecordNumbers.Take(oSignals.NumberOfSignals))
        Assert.Equal(EldeLin.enuSignals.enuSignalsLong, oSignals.ArrSignals(0))
        Assert.Equal(afEMA(30) - 2 * afStdErr(30), oSignals.ArrPlotAtValues(0), 3)
        Assert.Equal(EldeLin.enuSignals.enuSignalsShort, oSignals.ArrSignals(1))
        Assert.Equal(afEMA(63) + 2 * afStdErr(63), oSignals.ArrPlotAtValues(1), 3)
        Assert.Equal(EldeLin.enuPCDChartZone.enuChartZonePricePlot, oSignals.ArrZone(0))
    End Sub

    ''' <summary>
    ''' Every other system the host can run on these bars gets through CreateSignals and CreatePlot.
    ''' </summary>
    <Theory>
    <InlineData("CSystemBOLT")>
    <InlineData("CSystemCCIC")>
    <InlineData("CSystemCCID")>
    <InlineData("CSystemCCIFP")>
    <InlineData("CSystemCCIP")>
    <InlineData("CSystemCHAD")>
    <InlineData("CSystemCHAP")>
    <InlineData("CSystemCNBH")>
    <InlineData("CSystemCNCA")>
    <InlineData("CSystemCNDS")>
    <InlineData("CSystemCNEL")>
    <InlineData("CSystemCNHAM")>
    <InlineData("CSystemCNHMR")>
    <InlineData("CSystemCNIHM")>
    <InlineData("CSystemCNKCK")>
    <InlineData("CSystemCNMES")>
    <InlineData("CSystemCNPL")>
    <InlineData("CSystemCNSSS")>
    <InlineData("CSystemCNTAS")>
    <InlineData("CSystemCNTI")>
    <InlineData("CSystemCNTM")>
    <InlineData("CSystemCNTO")>
    <InlineData("CSystemCNTSC")>
    <InlineData("CSystemDMI")>
    <InlineData("CSystemFloorBounce")>
    <InlineData("CSystemFloorBounceDaily")>
    <InlineData("CSystemFloorBreakCentral")>
    <InlineData("CSystemFloorBreakCentralDaily")>
    <InlineData("CSystemFloorBreakFirstDaily")>
    <InlineData("CSystemFloorBreakSecond")>
    <InlineData("CSystemFloorBreakSecondDaily")>
    <InlineData("CSystemGAPB")>
    <InlineData("CSystemGRPOP")>
    <InlineData("CSystemKBAND")>
    <InlineData("CSystemMACD")>
    <InlineData("CSystemMACM")>
    <InlineData("CSystemMFRB")>
    <InlineData("CSystemMFRC")>
    <InlineData("CSystemMFRD")>
    <InlineData("CSystemMOMP")>
    <InlineData("CSystemMV2C")>
    <InlineData("CSystemROCC")>
    <InlineData("CSystemROCD")>
    <InlineData("CSystemRSIP")>
    <InlineData("CSystemRWI")>
    <InlineData("CSystemSAR")>
    <InlineData("CSystemSTOC")>
    <InlineData("CSystemSTOD")>
    <InlineData("CSystemSTOM")>
    <InlineData("CSystemSTOP")>
    <InlineData("CSystemTLNBL")>
    <InlineData("CSystemTLNBM")>
    <InlineData("CSystemTLNBS")>
    <InlineData("CSystemTLNRL")>
    <InlineData("CSystemTLNRM")>
    <InlineData("CSystemTLNRS")>
    <InlineData("CSystemTRXD")>
    <InlineData("CSystemTXMFP")>
    <InlineData("CSystemTXMP")>
    <InlineData("CSystemVAPB")>
    <InlineData("CSystemVAPD2")>
    <InlineData("CSystemVAPTB2")>
    <InlineData("CSystemVOLC")>
    <InlineData("CSystemVOLT")>
    <InlineData("CSystemVTYB")>
    <InlineData("CSystemWLRC")>
    <InlineData("CSystemWLRD")>
    <InlineData("CSystemWLRP")>
    Public Sub SystemRunsUnderTheHost(ByVal sClass As String)
        Dim sOut As String = Run(sClass)
        Assert.Matches("CreateSignals: \d+ signals", sOut)
        Assert.Contains("CreatePlot:", sOut)
    End Sub

End Class
