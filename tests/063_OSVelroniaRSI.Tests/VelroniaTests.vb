<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Velronia systems run as the host runs them (stubs/Host) with Percentile Periods 10, on
''' 30 bars made here, each spanning half a point either side of its close: "peak" rises 1 a bar
''' from 100 to 119 (rec 19), then falls 1 a bar; "valley" falls 1 a bar from 100 to 81 (rec 19),
''' then rises 1 a bar. Each value is the mean of the oscillator of the closes, the same
''' oscillator of the up/down streak count and the percentile rank of the bar's % change.
''' </summary>
Public Class VelroniaTests

    Private Shared Function MakeBars(ByVal bPeak As Boolean) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSVelroniaRSITests." & If(bPeak, "peak", "valley") & ".csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim nClose As Integer
        For i As Integer = 0 To 29
            nClose = If(bPeak, If(i < 20, 100 + i, 119 - (i - 19)), If(i < 20, 100 - i, 81 + (i - 19)))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), nClose, nClose + 0.5, nClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal bPeak As Boolean) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars(bPeak), "Percentile Periods=10"}))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    <Fact>
    Public Sub RsiSystemBuysUnderTheLowLevelAndShortsOverTheHighLevel()
        ' Rising: RSI(3) 100, streak RSI(2) 100, rank 0: 66.6667. First fall (rec 20): RSI 66.67,
        ' streak RSI 4.76, rank 0: 23.8095; second (rec 21): 44.44, 4.35, 0: 16.2641, under 20.
        Dim sOut As String = Run("CSystemVelroniaRSI", True)
        Assert.Contains("CreateSignals: 1 signals" & vbLf & "  2020-01-22  rec   21  enuSignalsLong" & vbLf, sOut)
        Assert.Contains("PlotFullHistogram recs 10..29", sOut)
        Assert.Contains("2020-01-20  66.6667" & vbLf & "    2020-01-21  23.8095" & vbLf & "    2020-01-22  16.2641" & vbLf, sOut)
        ' Falling: all three terms 0. First rise (rec 20): 33.33, 95.24, rank 100: 76.1905; second
        ' (rec 21): 55.56, 95.65, 90: 80.4026, over 80.
        sOut = Run("CSystemVelroniaRSI", False)
        Assert.Contains("CreateSignals: 1 signals" & vbLf & "  2020-01-22  rec   21  enuSignalsShort" & vbLf, sOut)
        Assert.Contains("2020-01-21  76.1905" & vbLf & "    2020-01-22  80.4026" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub StochasticsSystemAveragesSlowedStochastics()
        ' Rising: %K(5) slowed 3 of the closes 90, of the streak 100, rank 0: 63.3333.
        Dim sOut As String = Run("CSystemVelroniaStoch", True)
        Assert.Contains("2020-01-20  63.3333" & vbLf, sOut)
        Assert.Contains("rec   22  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub WilliamsSystemMovesPercentROntoTheZeroToHundredScale()
        ' The library gives %R as -100 (HH - C) / (HH - LL), and +100 moves it onto 0..100.
        ' Rising: closes -16.67, so 83.33; the streak is at its 2-bar high, 100; rank 0: 61.1111.
        ' Rec 20: -75 + 100, -100 + 100, 0: 8.3333.
        Dim sOut As String = Run("CSystemVelroniaWilliamsR", True)
        Assert.Contains("2020-01-20  61.1111" & vbLf & "    2020-01-21  8.3333" & vbLf, sOut)
        Assert.Contains("CreateSignals: 1 signals" & vbLf & "  2020-01-21  rec   20  enuSignalsLong" & vbLf, sOut)
    End Sub

End Class
