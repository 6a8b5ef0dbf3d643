<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The NSP-31 library run as the host runs it (stubs/Host).
''' </summary>
Public Class NSP31Tests

    Private Shared Function WriteBars(ByVal sName As String, ByVal afClose As IList(Of Single), ByVal bOpenAtPriorClose As Boolean) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), sName)
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fOpen As Single
        For i As Integer = 0 To afClose.Count - 1
            fOpen = If(bOpenAtPriorClose AndAlso i > 0, afClose(i - 1), afClose(i))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{4:0.00},10",
                                     New Date(2020, 1, 1).AddDays(i), fOpen, Math.Max(fOpen, afClose(i)) + 0.5, Math.Min(fOpen, afClose(i)) - 0.5, afClose(i)))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    ''' <summary>
    ''' The bars of tests/030_OSTLBSystems.Tests: five teeth from 100 to falling peaks (130 ... 114),
    ''' a climb of 3 a bar to 142 (records 50-64), five teeth down to rising troughs (110 ... 134),
    ''' then a fall of 3 a bar; each bar opens at the prior close.
    ''' </summary>
    Private Shared Function TeethBars() As String
        Dim afClose As New List(Of Single)
        For Each fPeak As Single In {130, 126, 122, 118, 114}
            afClose.AddRange(Enumerable.Range(0, 5).Select(Function(i) 100 + (fPeak - 100) * i / 5))
            afClose.AddRange(Enumerable.Range(0, 5).Select(Function(i) fPeak - (fPeak - 100) * i / 5))
        Next
        afClose.AddRange(Enumerable.Range(0, 15).Select(Function(i) CSng(100 + 3 * i)))
        For Each fTrough As Single In {110, 116, 122, 128, 134}
            afClose.AddRange(Enumerable.Range(0, 5).Select(Function(i) 142 - (142 - fTrough) * i / 5))
            afClose.AddRange(Enumerable.Range(0, 5).Select(Function(i) fTrough + (142 - fTrough) * i / 5))
        Next
        afClose.AddRange(Enumerable.Range(0, 15).Select(Function(i) CSng(142 - 3 * i)))
        Return WriteBars("OSNSP31Tests.teeth.csv", afClose, True)
    End Function

    ''' <summary>
    ''' The swings of tests/019_OSStops.Tests: closes 116 down 2 a bar to 100 (rec 8), up 2 to 128
    ''' (rec 22), down 2.5 to 108 (rec 30), up 2 to 132 (rec 42), down 2 to 112 (rec 52), up 2 to 136
    ''' (rec 64), down 2 to 116 (rec 74), up 2 to 140; each bar opens at its close and spans half a
    ''' point either side, so with ATR Periods 1 the ATR of the bar before an entry is 2.5.
    ''' </summary>
    Private Shared Function SwingBars() As String
        Dim afClose As New List(Of Single)
        Dim fClose As Single = 118
        Dim aSwings(,) As Single = {{9, -2}, {14, 2}, {8, -2.5F}, {12, 2}, {10, -2}, {12, 2}, {10, -2}, {12, 2}}
        For nSwing As Integer = 0 To aSwings.GetUpperBound(0)
            For nBar As Integer = 1 To CInt(aSwings(nSwing, 0))
                fClose += aSwings(nSwing, 1)
                afClose.Add(fClose)
            Next
        Next
        Return WriteBars("OSNSP31Tests.swings.csv", afClose, False)
    End Function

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

    Private Shared Function Run(ByVal sClass As String, ByVal sBars As String, ByVal ParamArray asParams() As String) As String
        Return Host({"run", GetType(CSystemsLib).Assembly.Location, sClass, sBars}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryTheSystemAndTheStops()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSNSP31.CSystemsLib\s+ID 215, ""NSP-31""", sOut)
        Assert.Matches("\(NSP-31\)\s+Periods = 14\s+Pivots Term = 7\s+Min Pivots on Trendline = 2\s+Short Above = 0\s+Long Below = 0", sOut)
        Assert.Matches("""NSP Break even stop""[^\n]*\s+Threshold = 2\s+Stop Level = 1\s+ATR Periods = 14", sOut)
        Assert.Matches("""NSP Trailing Profit Stop""[^\n]*\s+Threshold = 4\s+Cushion = 2\s+ATR Periods = 14", sOut)
    End Sub

    ''' <summary>
    ''' The 14-bar CCI's rising line through its troughs breaks downward at rec 90, above the entry
    ''' level 0 (a short needs the broken line above it); an entry level of 80 drops it.
    ''' </summary>
    <Fact>
    Public Sub SystemSignalsBreaksOfTheCciTrendlines()
        Dim sOut As String = Run("CSystemNSP31", TeethBars())
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("2020-03-31  rec   90  enuSignalsShort", sOut)
        Assert.Contains("CreateSignals: 0 signals", Run("CSystemNSP31", TeethBars(), "Short Above=80"))
    End Sub

    ''' <summary>
    ''' Long at 124 (rec 20): the 2 ATR threshold, 129, is first reached by the high of 130.5 on rec
    ''' 41; the stop then sits 1 ATR over the entry, 126.5, and the low of 125.5 on rec 45 hits it.
    ''' </summary>
    <Fact>
    Public Sub BreakEvenArmsAtTheThresholdAndExitsAtTheStop()
        Dim sOut As String = Run("CStopsNSP_BreakEven", SwingBars(), "ATR Periods=1")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 124: exit 2020-02-15 (rec 45) at level 126.5 [enuStopBreakEven]", sOut)
        Assert.Contains("PlotPriceMultiPolyLine rec 20 at 129 to rec 41 at 129", sOut)
    End Sub

    ''' <summary>
    ''' With no ATR yet (30 periods at rec 20) the stop falls back to 2 % and 1 % of the entry: the
    ''' high of 126.5 on rec 21 passes the 126.48 threshold and the low of 125 on rec 23 the 125.24
    ''' stop.
    ''' </summary>
    <Fact>
    Public Sub BreakEvenFallsBackToPercentOfTheEntryWithoutAnAtr()
        Dim sOut As String = Run("CStopsNSP_BreakEven", SwingBars(), "ATR Periods=30")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 124: exit 2020-01-24 (rec 23) at level 125.24 [enuStopBreakEven]", sOut)
    End Sub

    ''' <summary>
    ''' Long at 124 (rec 20): the 4 ATR threshold, 134, is first closed at on rec 63; the best close,
    ''' 136 (rec 64), less the 2 ATR cushion puts the stop at 131, closed through on rec 67 (130).
    ''' </summary>
    <Fact>
    Public Sub TrailingProfitTrailsTheBestCloseByTheCushion()
        Dim sOut As String = Run("CStopsNSP_TrailingProfit", SwingBars(), "ATR Periods=1")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 124: exit 2020-03-08 (rec 67) at level 131 [enuStopProfitTrail]", sOut)
    End Sub

    ''' <summary>
    ''' A trade longer than Time Limit (long rec 20 to 40, limit 5) is drawn up to rec 25, and the
    ''' short from rec 45 after it is drawn too.
    ''' </summary>
    <Theory>
    <InlineData(GetType(CStopsNSP_BreakEven))>
    <InlineData(GetType(CStopsNSP_TrailingProfit))>
    Public Sub PlotDrawsTradesAfterOneLongerThanTheTimeLimit(ByVal tStop As Type)
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(SwingBars())
        Dim oStop As EldeLin.CStopBase = CType(Activator.CreateInstance(tStop), EldeLin.CStopBase)
        Dim oSignals As New OSUtility.CSignals(), anAdvisor(oDP.NumRec - 1) As Short
        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, oDP.Close(20), 20)
        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsExit, 40)
        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, oDP.Close(45), 45)
        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsExit, 50)
        oStop.ParameterValue(3) = 5
        Dim oPlot As New Global.Host.CPlotRecorder(oDP), oOut As New StringWriter(), oOld As TextWriter = Console.Out
        oStop.Plot(oDP, oSignals, New OSIndi.CIndicatorLib(), oPlot, anAdvisor, anAdvisor)
        Console.SetOut(oOut)
        oPlot.Print(oDP)
        Console.SetOut(oOld)
        Assert.Contains("to rec 25 at", oOut.ToString())
        Assert.Contains("rec 45 at", oOut.ToString())
    End Sub

End Class
