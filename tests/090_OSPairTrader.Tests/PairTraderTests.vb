<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Pair Trader library run as the host runs it (stubs/Host), on bars made here.
''' </summary>
Public Class PairTraderTests

    ''' <summary>
    ''' Writes bars with the given closes; each bar opens at its close and spans fSpread either
    ''' side of it.
    ''' </summary>
    Private Shared Function MakeBars(ByVal afClose As IEnumerable(Of Single), Optional ByVal fSpread As Single = 0.5) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSPairTraderTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim nRec As Integer
        For Each fClose As Single In afClose
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(nRec), fClose, fClose + fSpread, fClose - fSpread))
            nRec += 1
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Host(ByVal nExpected As Integer, ByVal ParamArray asArgs() As String) As String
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
        Return oOut.ToString()
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal afClose As IEnumerable(Of Single), ByVal ParamArray asParams() As String) As String
        Return Host(0, {"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars(afClose)}.Concat(asParams).ToArray())
    End Function

    ''' <summary>
    ''' Host.exe run of a stop (long from rec 20) on closes 100 up 1 a bar to 124 (rec 24) and down
    ''' 1 a bar to 104, each bar spanning a point either side of its close: with ATR Periods 1 the
    ''' ATR of the bar before entry is its true range, 2.
    ''' </summary>
    Private Shared Function RunStop(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Dim afClose As IEnumerable(Of Single) = Enumerable.Range(0, 45).Select(Function(i) CSng(If(i <= 24, 100 + i, 148 - i)))
        Return Host(0, {"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars(afClose, 1), "ATR Periods=1"}.Concat(asParams).ToArray())
    End Function

    ''' <summary>
    ''' Closes 104 down to 100 (recs 0-4), then 100 and 100.2 in turn, with a spike to 110 on rec 15
    ''' and a dip to 90 on rec 25. With 5 periods and 1.5 deviations the alternation stays inside
    ''' the bands (100.2 under about 100.23, 100 over about 99.93).
    ''' </summary>
    Private Shared Function SpikeAndDip() As Single()
        Dim afClose As New List(Of Single) From {104, 103, 102, 101, 100}
        For nRec As Integer = 5 To 35
            afClose.Add(If(nRec = 15, 110, If(nRec = 25, 90, If(nRec Mod 2 = 0, 100, 100.2F))))
        Next
        Return afClose.ToArray()
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryAndItsSixClasses()
        Dim sOut As String = Host(0, "list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSPairTrader.CSystemsLib\s+ID 233, ""Pair Trader""", sOut)
        For Each sName As String In {"""Bollinger Bands on Close"" (BOLC)", """Pair Correlation"" (PT-CORR)", """Pairs""", """Price Ratio""",
                                     """Fixed Loss Stop On Close""", """Fixed Profit Stop On Close"""}
            Assert.Contains(sName, sOut)
        Next
    End Sub

    ''' <summary>
    ''' The spike closes 110 over an upper band of about 108 (mean 102.08 of recs 11-15 plus 1.5
    ''' deviations of about 4), and rec 16 closes back under it: a sell. The dip mirrors it: a buy
    ''' on rec 26. Each signal comes twice (a marker at the bar's extreme and one on the band). The
    ''' first bar with bands (rec 4) gives none: its previous bar has no band.
    ''' </summary>
    <Fact>
    Public Sub BollingerOnCloseSignalsClosesBackInsideTheBands()
        Dim sOut As String = Run("CSystemBOLOnClose", SpikeAndDip(), "Periods=5", "Bandwidth=1.5")
        Assert.Contains("CreateSignals: 4 signals", sOut)
        Assert.Contains("2020-01-17  rec   16  enuSignalsShort", sOut)
        Assert.Contains("2020-01-27  rec   26  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' A fractional bandwidth is used as given: 1.9 deviations (about 3.96 each) put the spike's
    ''' band at about 109.6, under 110, so the spike and the dip still signal; rounded to 2 the
    ''' band would be 110.0 and neither would.
    ''' </summary>
    <Fact>
    Public Sub BollingerOnCloseKeepsAFractionalBandwidth()
        Assert.Contains("CreateSignals: 4 signals", Run("CSystemBOLOnClose", SpikeAndDip(), "Periods=5", "Bandwidth=1.9"))
        Assert.Contains("CreateSignals: 0 signals", Run("CSystemBOLOnClose", SpikeAndDip(), "Periods=5", "Bandwidth=2"))
    End Sub

    ''' <summary>
    ''' 1 ATR (2) under the entry close of 120 is 118: the low touches it on rec 29 (close 119), but
    ''' the stop waits for a close at or under it, rec 30.
    ''' </summary>
    <Fact>
    Public Sub FixedLossOnCloseExitsOnTheFirstCloseThroughTheLevel()
        Dim sOut As String = RunStop("CStopsFixedLossOnClose")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 120: exit 2020-01-31 (rec 30) at level 0 [enuStopFixedLoss]", sOut)
        Assert.Contains("PlotPriceMultiPolyLine rec 20 at 118 to rec 30 at 118", sOut)
    End Sub

    ''' <summary>
    ''' 1 ATR (2) over the entry close of 120 is 122: the high reaches it on rec 21 (close 121), the
    ''' close on rec 22.
    ''' </summary>
    <Fact>
    Public Sub FixedProfitOnCloseExitsOnTheFirstCloseAtTheTarget()
        Dim sOut As String = RunStop("CStops_FixedProfitOnClose")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 120: exit 2020-01-23 (rec 22) at level 0 [enuStopFixedProfit]", sOut)
    End Sub

    ''' <summary>
    ''' A trade longer than Time Limit (long rec 20 to 40, limit 5) is drawn up to rec 25, as far as
    ''' CalculateExit tests it, and the short from rec 41 after it is drawn too.
    ''' </summary>
    <Theory>
    <InlineData(GetType(CStopsFixedLossOnClose))>
    <InlineData(GetType(CStops_FixedProfitOnClose))>
    Public Sub PlotDrawsTradesAfterOneLongerThanTheTimeLimit(ByVal tStop As Type)
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(MakeBars(Enumerable.Range(0, 45).Select(Function(i) CSng(100 + i)), 1))
        Dim oStop As EldeLin.CStopBase = CType(Activator.CreateInstance(tStop), EldeLin.CStopBase)
        Dim oSignals As New OSUtility.CSignals(), anAdvisor(oDP.NumRec - 1) As Short
        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, oDP.Close(20), 20)
        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsExit, 40)
        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, oDP.Close(41), 41)
        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsExit, 43)
        oStop.ParameterValue(2) = 5
        Dim oPlot As New Global.Host.CPlotRecorder(oDP), oOut As New StringWriter(), oOld As TextWriter = Console.Out
        oStop.Plot(oDP, oSignals, New OSIndi.CIndicatorLib(), oPlot, anAdvisor, anAdvisor)
        Console.SetOut(oOut)
        oPlot.Print(oDP)
        Console.SetOut(oOld)
        Assert.Contains("to rec 25 at", oOut.ToString())
        Assert.Contains("rec 41 at", oOut.ToString())
    End Sub

End Class
