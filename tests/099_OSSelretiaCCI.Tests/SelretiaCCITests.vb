<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The CCI jobs run as the host runs them (stubs/Host), on daily bars made here (one a day from
''' 2020-01-01, each bar 0.5 either side of its close), mostly a V (VCloses). On an even trend CCI(14) settles at 6.5 / (0.015 x 3.5)
''' = ±123.8095 and the turbo CCI(6) at 2.5 / (0.015 x 1.5) = ±111.1111; after each turn CCI(14)
''' overshoots to ±152.7 (rec 49 / 79) and falls back to ±139.6 on the next bar. Worked out by hand.
''' </summary>
Public Class SelretiaCCITests

    Private Shared Function Host(ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    ''' <summary>
    ''' The V: down 1 a bar from 150 to 110 (rec 40), up 1 a bar to 140 (rec 70), then down 1 a bar.
    ''' </summary>
    Private Shared Function VCloses() As Single()
        Return Enumerable.Range(0, 100).Select(Function(i) CSng(If(i <= 40, 150 - i, If(i <= 70, 110 + (i - 40), 140 - (i - 70))))).ToArray()
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Return RunOn(VCloses(), sClass, asParams)
    End Function

    Private Shared Function RunOn(ByVal afClose() As Single, ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSSelretiaCCITests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To afClose.Length - 1
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), afClose(i), afClose(i) + 0.5, afClose(i) - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return Host({"run", GetType(CSystemsLib).Assembly.Location, sClass, sPath}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryAndItsStops()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSSelretiaCCI.CSystemsLib\s+ID 212, ""SelretiaCCI""", sOut)
        Assert.Matches("stop\s+OSSelretiaCCI.CStops_WCITCCIintoCCI\s+""CCI TCCI crossing into CCI""", sOut)
    End Sub

    ''' <summary>
    ''' CCI and turbo CCI lines; the filter is -1 once CCI has stayed below zero past Trend Periods,
    ''' +1 above.
    ''' </summary>
    <Fact>
    Public Sub SelretiaCciDrawsCciTurboCciAndTheTrend()
        Dim sOut As String = Run("CSelretiaCCI")
        Assert.Contains("    2020-01-21  -123.8095" & vbLf, sOut)
        Assert.Contains("    2020-03-01  111.1111" & vbLf, sOut)
        Assert.Contains("  2020-01-21  -1" & vbLf, sOut)
        Assert.Contains("  2020-03-01  1" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Rec 44: the close 114 rises above its 14-bar mean 113.93 (rec 43: 113 below 114.36), so CCI
    ''' turns positive; rec 74 mirrors it (136 below 136.07).
    ''' </summary>
    <Fact>
    Public Sub ZeroLineCrossoverSignalsWhereCciChangesSign()
        Dim sOut As String = Run("CSystemCCIZLC")
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   44  enuSignalsLong", sOut)
        Assert.Contains("rec   74  enuSignalsShort", sOut)
    End Sub

    ''' <summary>
    ''' Extreme 100: rec 50 falls 13.1 from 152.7 (short), rec 80 rises 13.1 from -152.7 (long). The
    ''' 31.6 rise at rec 41 from -123.8 does not buy: CCI has not fallen yet, so buys are not armed.
    ''' </summary>
    <Fact>
    Public Sub HookFromExtremeTradesTheTurnBeyondTheThreshold()
        Dim sOut As String = Run("CSystemWCIHFE", "Extreme Threshold=100")
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   50  enuSignalsShort", sOut)
        Assert.Contains("rec   80  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' A long from rec 20 (CCI -123.8) holds while CCI rises to its 152.7 peak and exits on the
    ''' 13.1 fall at rec 50; the short from rec 51 exits at rec 80 in the same way.
    ''' </summary>
    <Fact>
    Public Sub HookStopExitsOnAFallBackFromTheBestCci()
        Dim sOut As String = Run("CStops_WCIHook")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 130: exit 2020-02-20 (rec 50)", sOut)
        Assert.Contains("short entry 2020-02-21 (rec 51) at 121: exit 2020-03-21 (rec 80)", sOut)
    End Sub

    ''' <summary>
    ''' An entry before rec 2 x CCI Periods (28) is left to other stops: the long from rec 20 never
    ''' exits although CCI crosses zero at rec 44.
    ''' </summary>
    <Fact>
    Public Sub ZeroLineStopIgnoresEntriesBeforeTheCciWarmup()
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 130: no exit up to the last bar", Run("CStops_WCIZLCross"))
    End Sub

    ''' <summary>
    ''' On the even fall CCI stays at -123.8: its 5-bar range (0) is under Cushion 5 from the first
    ''' bar checked, rec 28 + 5 = 33.
    ''' </summary>
    <Fact>
    Public Sub FlatStopExitsWhenCciStopsMoving()
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 130: exit 2020-02-03 (rec 33)", Run("CStops_WCIFlat"))
    End Sub

    ''' <summary>
    ''' Up 2 a bar to 160 (rec 30, CCI 123.8), four bars down 1, then up 2 a bar. Rec 31 falls below
    ''' the 120 origin (100.4), arming a long; rec 34 enters the ±50 zone at 41.7 and rec 35 rejects
    ''' it at 62.2 (20.5 above the low, more than the magnitude 10): a long.
    ''' </summary>
    <Fact>
    Public Sub ZeroLineRejectBuysAPullbackThatTurnsBeforeZero()
        Dim afClose As New List(Of Single)
        For i As Integer = 0 To 30
            afClose.Add(100 + 2 * i)
        Next
        For i As Integer = 1 To 4
            afClose.Add(160 - i)
        Next
        For i As Integer = 1 To 19
            afClose.Add(156 + 2 * i)
        Next
        Dim sOut As String = RunOn(afClose.ToArray(), "CSystemWCIZLR")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   35  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' Extreme 100: the long from rec 20 exits at rec 50, where CCI drops 13.1 from 152.7 (above the
    ''' extreme); the short from rec 51 at rec 80, the mirror turn.
    ''' </summary>
    <Fact>
    Public Sub HfeStopExitsOnAHookBeyondTheExtreme()
        Dim sOut As String = Run("CStops_WCIHFEStop", "Extreme=100")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 130: exit 2020-02-20 (rec 50)", sOut)
        Assert.Contains("short entry 2020-02-21 (rec 51) at 121: exit 2020-03-21 (rec 80)", sOut)
    End Sub

    ''' <summary>
    ''' Rec 46: turbo CCI 111.1 above CCI 93.3 (positive); rec 47: 111.1 at or below CCI 130.7, so the
    ''' long from rec 20 exits there.
    ''' </summary>
    <Fact>
    Public Sub TcciStopExitsWhenTheTurboCciCrossesIntoTheCci()
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 130: exit 2020-02-17 (rec 47) at level 0 [enuStopUserDefined]", Run("CStops_WCITCCIintoCCI"))
    End Sub

    ''' <summary>
    ''' On a straight fall the 25-bar least-squares line passes through the close, and a touch counts:
    ''' the long from rec 20 exits at the first bar checked, rec 25 + 1.
    ''' </summary>
    <Fact>
    Public Sub LsmaStopExitsWhenTheCloseReachesTheLsma()
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 130: exit 2020-01-27 (rec 26)", Run("CStops_WCILSMA"))
    End Sub

    ''' <summary>
    ''' Up 2 a bar to 160 (rec 30), down 1 a bar to 155 (rec 35), one bar up 2, then down 2 a bar.
    ''' CCI falls below the 120 origin at rec 31, zig-zags inside ±50 (low 19.6 at rec 35, high 45.3
    ''' at rec 36: 25.7 apart, over the reject magnitude 10) and drops to -9.2 at rec 37, more than
    ''' the exit magnitude below the high: the failed bullish reject is a short.
    ''' A fractional Reject Magnitude is kept: 25.6 (not 26) is under the 25.66 zig-zag, so rec 37
    ''' still sells.
    ''' </summary>
    <Fact>
    Public Sub ShamuSellsAFailedZigZagNearZeroAfterARise()
        Dim afClose As New List(Of Single)
        For i As Integer = 0 To 30
            afClose.Add(100 + 2 * i)
        Next
        For i As Integer = 1 To 5
            afClose.Add(160 - i)
        Next
        afClose.Add(157)
        For i As Integer = 1 To 19
            afClose.Add(157 - 2 * i)
        Next
        Dim sOut As String = RunOn(afClose.ToArray(), "CSystemWCIShamu")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   37  enuSignalsShort", sOut)
        sOut = RunOn(afClose.ToArray(), "CSystemWCIShamu", "Reject Magnitude=25.6")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   37  enuSignalsShort", sOut)
    End Sub

    ''' <summary>
    ''' Up 1 a bar to 130 (rec 30), three bars up 4, one down 1 (rec 34), then up 3 a bar. CCI peaks at
    ''' 193.5 (rec 33) and falls inside the 150 origin at rec 34; it bottoms at 131.0 (rec 38), rounds
    ''' up to 133.3 and breaks back below 131.0 at rec 42 (129.4) with no curvature change for more
    ''' than Round Bars (3): a short.
    ''' </summary>
    <Fact>
    Public Sub VegasTradesTheBreakFromARoundingAfterAnExtreme()
        Dim afClose As New List(Of Single)
        For i As Integer = 0 To 30
            afClose.Add(100 + i)
        Next
        afClose.AddRange({134, 138, 142, 141})
        For i As Integer = 1 To 14
            afClose.Add(141 + 3 * i)
        Next
        Dim sOut As String = RunOn(afClose.ToArray(), "CSystemWCIVegas2")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   42  enuSignalsShort", sOut)
    End Sub

    ''' <summary>
    ''' Up 1 a bar to 129 (rec 29), then 131, 133, 132, 131, 130, 127, 128, 129, 130, 128 and up 2 a
    ''' bar. CCI pivots (30 points of turn): high 148.7 at rec 31 (beyond the 120 origin), low -16.7
    ''' (rec 35), high 35.9 (rec 38), and the lower low -48.4 at rec 39, inside ±50; rec 40 turns up
    ''' to 22.2, over 10 above it, within 15 bars of the high: a long.
    ''' </summary>
    <Fact>
    Public Sub ReverseDivergenceBuysALowerCciLowAfterAStrongHigh()
        Dim afClose As New List(Of Single)
        For i As Integer = 0 To 29
            afClose.Add(100 + i)
        Next
        afClose.AddRange({131, 133, 132, 131, 130, 127, 128, 129, 130, 128})
        For i As Integer = 1 To 10
            afClose.Add(128 + 2 * i)
        Next
        Dim sOut As String = RunOn(afClose.ToArray(), "CSystemWCIRD")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   40  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' Closes alternating 100 / 101 to rec 29, then down and up in legs. CCI turns down (by the
    ''' 30-point pivot sensitivity) from -28.3 at rec 38 and from -30.6 at rec 46: two highs within
    ''' the cushion (10) of the higher one, a flat line at (2 x -28.3 - 10) / 2 = -33.3, inside ±50.
    ''' Rec 49 breaks it, from -36.2 to 16.8: a long.
    ''' </summary>
    <Fact>
    Public Sub HorizontalTrendlineBreakBuysAboveTwoEqualCciHighs()
        Dim afClose As New List(Of Single)
        For i As Integer = 0 To 29
            afClose.Add(100 + i Mod 2)
        Next
        afClose.AddRange({98, 95, 92, 89, 88, 87, 86, 89, 92, 90, 87, 84, 81, 82, 83, 84, 85, 82, 84, 86, 88, 90, 92, 94, 96, 98})
        Dim sOut As String = RunOn(afClose.ToArray(), "CSystemWCIHTLB")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   49  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' An inverse head and shoulders on CCI (pivots turn by the sensitivity 10): lows -180.8 (rec 36),
    ''' head -249.8 (rec 39) and -111.1 (rec 47), both shoulders over 30 above the head; the
    ''' neckline through the highs -12.6 (rec 37) and -28.7 (rec 42), inside ±50, stands at -51.2 on
    ''' rec 49, where CCI crosses it from -60.1 to -2.1: a long.
    ''' </summary>
    <Fact>
    Public Sub GhostBuysTheNecklineBreakOfAnInverseHeadAndShoulders()
        Dim afClose As New List(Of Single)
        For i As Integer = 0 To 29
            afClose.Add(100 + i Mod 2)
        Next
        afClose.AddRange({100, 99, 102, 101, 100, 99, 98, 100, 97, 94, 91, 94, 97, 94, 93, 92, 91, 90, 92, 94, 96, 98, 100, 102, 104, 106})
        Dim sOut As String = RunOn(afClose.ToArray(), "CSystemWCIGhost")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   49  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' On the Ghost bars the trendline engine (OSTLBSystems) draws the falling line through the CCI
    ''' highs of rec 37 and 42; CCI breaks above it at rec 49 after being below Long Below (-80) at
    ''' rec 47 (-111.1): a long.
    ''' </summary>
    <Fact>
    Public Sub TrendlinesBuyACciBreakAboveItsFallingLine()
        Dim afClose As New List(Of Single)
        For i As Integer = 0 To 29
            afClose.Add(100 + i Mod 2)
        Next
        afClose.AddRange({100, 99, 102, 101, 100, 99, 98, 100, 97, 94, 91, 94, 97, 94, 93, 92, 91, 90, 92, 94, 96, 98, 100, 102, 104, 106})
        Dim sOut As String = RunOn(afClose.ToArray(), "CSystemWCITLB")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   49  enuSignalsLong", sOut)
    End Sub

End Class
