<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the SqueezeTrader library run as the host runs it (stubs/Host), on bars made here:
''' flat at 100 for 30 bars, up 1 a bar to 120 (rec 49), down 1 a bar to 100 (rec 69); every bar
''' opens at its close and spans half a point either side. Expected values were worked out by hand.
''' </summary>
Public Class SqueezeTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSSqueezeTraderTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 69
            fClose = If(i < 30, 100, If(i < 50, 71 + i, 169 - i))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Run(ByVal nExpected As Integer, ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(nExpected, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars()}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    <Fact>
    Public Sub BandwidthIsUpperMinusLowerBand()
        ' Closes 100,100,100,100,101: deviation 0.4, bands 2 deviations out, width 1.6.
        Dim sOut As String = Run(0, "CBBBandwidth", "Periods=5")
        Assert.Contains("2020-01-30  0" & vbLf & "  2020-01-31  1.6" & vbLf & "  2020-02-01  3.2" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub KBSqueezeCentresMomentumOnlyWhereItIsComputed()
        ' KC Periods 2 under Momentum Periods 5: bars 2 to 4 stay 0; rec 31 is 102 against 100.
        Dim sOut As String = Run(0, "CKBSqueeze", "KC Periods=2", "Momentum Periods=5")
        Assert.Contains("2020-01-03  0" & vbLf & "  2020-01-04  0" & vbLf & "  2020-01-05  0" & vbLf, sOut)
        Assert.Contains("2020-02-01  2" & vbLf, sOut)
        Assert.Contains("PlotFullHistogramWithColors recs 0..69", sOut)
    End Sub

    <Fact>
    Public Sub KBSqueezeRefusesAPeriodBelowOne()
        Assert.Contains("parameters not valid: Invalid KC ATR Periods", Run(2, "CKBSqueeze", "KC ATR Periods=0"))
    End Sub

    <Fact>
    Public Sub HATrendIsUpWhileTheSmoothedCloseIsOverTheMidpoint()
        Dim sOut As String = Run(0, "CHATrend", "Periods=5")
        Assert.Contains("2020-01-30  -1" & vbLf & "  2020-01-31  1" & vbLf, sOut)
        Assert.Contains("2020-02-20  1" & vbLf & "  2020-02-21  -1" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub ClassicSqueezeBreaksOutWhileTheBandsAreNarrow()
        ' Bandwidth 0 then 1.6 stays under one ATR (1); bandwidth 3.2 does not.
        Dim sOut As String = Run(0, "CSystemClassicSqueeze", "BB Periods=5", "BB Deviations=1", "ATR Periods=5",
                                 "ATR Lookback=5", "ATR Multiplier=1", "Breakout Lookback=5")
        Assert.Contains("CreateSignals: 2 signals" & vbLf & "  2020-01-31  rec   30  enuSignalsLong" & vbLf &
                        "  2020-02-01  rec   31  enuSignalsLong" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub KBSqueezeSystemSignalsWhenBothBandsLeaveTheChannel()
        ' Rec 33: bands 103.414/100.586 against channel 103.4/100.6, momentum 104 against 100.
        Dim sOut As String = Run(0, "CSystemKBSqueeze", "BB Periods=5", "BB Width=1", "KC Periods=5", "KC ATR Periods=5",
                                 "KC Width=1", "Momentum Periods=5")
        Assert.Contains("CreateSignals: 1 signals" & vbLf & "  2020-02-03  rec   33  enuSignalsLong" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub StopExitsAfterTwoBarsOfMomentumAgainstTheTrade()
        ' Momentum 105 (rec 34), 104.95, 104.90: the second fall in a row exits the long.
        Dim sOut As String = Run(0, "CStopSqueeze", "Momentum Periods=5")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 100: exit 2020-02-06 (rec 36)", sOut)
        Assert.Contains("short entry 2020-02-07 (rec 37) at 108: no exit up to the last bar", sOut)
    End Sub

End Class
