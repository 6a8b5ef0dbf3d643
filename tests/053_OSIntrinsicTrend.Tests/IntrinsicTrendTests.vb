<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Intrinsic Trend library run as the host runs it (stubs/Host run), on bars made here: 110 to
''' rec 19, down 1 a bar to 100 (rec 29), then up 0.5 a bar to 140.5 (rec 110), except rec 101,
''' which closes at 131 (5 under the line); each bar spans 0.5 either side of its close. With the
''' default Major Pivot Sense 5 the low of rec 29 is confirmed on rec 41: the trend is long from
''' there, its centre line the fit of the closes from rec 29, which lie on a line up to rec 100.
''' </summary>
Public Class IntrinsicTrendTests

    Private Shared Function Bars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "IntrinsicTrend.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To 110
            Dim fClose As Double = If(i < 20, 110, If(i < 30, 109 - (i - 20), If(i = 101, 131, 100 + 0.5 * (i - 29))))
            oLines.Add(String.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                       New DateTime(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function HostRun(ByVal sClass As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, Bars()}))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    <Fact>
    Public Sub BandBounceBuysTheCloseBackOverTheLowerBand()
        ' Rec 101 closes under the lower band (centre 135.7316 less 2 ATR), rec 102 back over it.
        Dim sOut As String = HostRun("CIntrinsicTrendSysBandBounce")
        Assert.Contains("CreateSignals: 1 signals" & vbLf & "  2020-04-12  rec  102  enuSignalsLong" & vbLf, sOut)
        Assert.Contains("  PlotPriceIndicatorWithColors recs 41..110" & vbLf & "    2020-02-11  106" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub TrendLineBounceWaitsOutTheWarmupAfterTheFlip()
        ' Long from rec 41; Warmup 50 lets signals in from rec 92, on each bar whose low dips under
        ' the line and whose close is on it; rec 101 closes under it.
        Dim sOut As String = HostRun("CIntrinsicTrendSysTrendLineBounce")
        Assert.Contains("CreateSignals: 18 signals" & vbLf & "  2020-04-02  rec   92  enuSignalsLong" & vbLf, sOut)
        Assert.DoesNotContain("rec  101", sOut)
    End Sub

    <Fact>
    Public Sub SmoothnessIsAHundredOnAStraightLongTrend()
        Dim sOut As String = HostRun("CIntrinsicTrendIndSmoothness")
        Assert.Matches("2020-02-10  -\d", sOut)
        Assert.Contains("  2020-02-11  100" & vbLf, sOut)
        Assert.Contains("  2020-04-10  100" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub StrengthRestartsAtFiftyAndWeighsClosesAgainstTheCentre()
        ' Rec 101: only a short distance (135.7316 - 131) in a long trend: 0. Rec 102: long 2/15 *
        ' 0.2595 against short 13/15 * 2/15 * 4.7316: 5.9507.
        Dim sOut As String = HostRun("CIntrinsicTrendIndStrength")
        Assert.Contains("  2020-02-11  50" & vbLf, sOut)
        Assert.Contains("  2020-04-11  0" & vbLf & "  2020-04-12  5.9507" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub QualityIsAHundredWhileClosesHoldOverTheLowerBand()
        Dim sOut As String = HostRun("CIntrinsicTrendIndTrendQuality")
        Assert.Contains("  2020-02-11  50" & vbLf & "  2020-02-12  100" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub SlopeIsThePercentChangePerBarOfTheCentre()
        ' Rec 42: (106.5 - 106) / 106 from the flip; rec 100: (135.5 - 128.5) / (14 * 128.5), 14 bars back.
        Dim sOut As String = HostRun("CIntrinsicTrendIndTrendSlope")
        Assert.Contains("  2020-02-12  0.4717" & vbLf, sOut)
        Assert.Contains("  2020-04-10  0.3891" & vbLf, sOut)
    End Sub

End Class
