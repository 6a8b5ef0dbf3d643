<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The WaveTrader library run as the host runs it (stubs/Host). The intraday bars made here are
''' three sessions of 78 five-minute bars on a 10-bar saw (up 1 a bar for 5 bars, then down),
''' every bar half a point high to low: the saw climbs 0.4 a cycle on days 1 and 2 (higher lows)
''' and falls 0.4 a cycle on day 3 (lower highs). Expected records were worked out by hand.
''' </summary>
Public Class WaveTraderTests

    Friend Shared Function MakeBars(ByVal sName As String, ByVal bIntraday As Boolean) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), sName & ".csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fDrift, fClose As Single
        Dim dBar As Date
        For i As Integer = 0 To 233
            fDrift = If(i < 156, 0.4F * (i \ 10), 6.4F - 0.4F * ((i - 156) \ 10))
            fClose = 100 + If(i Mod 10 <= 5, i Mod 10, 10 - i Mod 10) + fDrift
            dBar = If(bIntraday, New Date(2021, 3, 1, 9, 30, 0).AddDays(i \ 78).AddMinutes(5 * (i Mod 78)), New Date(2021, 3, 1).AddDays(i))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd HH:mm},{1},{2},{3},{1},1000",
                                     dBar, fClose, fClose + 0.25F, fClose - 0.25F))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Friend Shared Function HostRun(ByVal sClass As String, ByVal sBars As String, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, sBars}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryAndItsPlugins()
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"list", GetType(CSystemsLib).Assembly.Location}))
        Finally
            Console.SetOut(oOld)
        End Try
        Assert.Matches("library\s+OSWaveTrader.CSystemsLib\s+ID 218, ""WaveTrader""", oOut.ToString())
        Assert.Matches("indicator\s+OSWaveTrader.CWTZigZag\s+""WaveTrader ZigZag"" \(WT_ZZ\)", oOut.ToString())
    End Sub

    <Fact>
    Public Sub RtHllhBuysHigherLowsAndSellsLowerHighsFromBar100()
        ' A low pivot at 100 confirms two bars later (ATR 1.25); the previous low (90) is on the
        ' same day and higher by 0.4. Day 3's first lower high (165 vs 155) is on another day.
        Dim sOut As String = HostRun("CDevRTHLLHSystem", MakeBars("WaveTraderIntraday", True))
        Assert.Contains("CreateSignals: 12 signals", sOut)
        Assert.Contains("rec  102  enuSignalsLong", sOut)
        Assert.Contains("rec  152  enuSignalsLong", sOut)
        Assert.Contains("rec  176  enuSignalsShort", sOut)
        Assert.Contains("rec  226  enuSignalsShort", sOut)
    End Sub

    <Fact>
    Public Sub RtHllhNeedsThePreviousPivotOnTheSameDay()
        ' The same prices as daily bars: each pivot is on a day of its own, so nothing signals.
        Dim sOut As String = HostRun("CDevRTHLLHSystem", MakeBars("WaveTraderDaily", False))
        Assert.Contains("CreateSignals: 0 signals", sOut)
    End Sub

    <Fact>
    Public Sub ZigZagDrawsTheSwingsAndMarksTheLastPivot()
        ' Start 2 * 14 + 1 = 29; a low at 30 confirms at 32 (-1 from there), the high at 35 at 37 (1).
        Dim sOut As String = HostRun("CWTZigZag", MakeBars("WaveTraderIntraday", True))
        Assert.Contains("PlotPriceLine rec 35 at 106.45 to rec 30 at 100.95", sOut)
        Dim asValues() As String = sOut.Split({vbLf}, StringSplitOptions.None).Skip(3).Take(40).Select(Function(s) s.Trim().Split(" "c).Last()).ToArray()
        Assert.Equal({"0", "-1", "-1", "-1", "-1", "-1", "1"}, asValues.Skip(31).Take(7).ToArray())
    End Sub

End Class
