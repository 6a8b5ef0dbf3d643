<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the Volume Systems 2 library run as the host runs it (stubs/Host), on bars made here,
''' one a day from 2020-01-01, each spanning half a point either side of its close: 100, then legs of
''' (bars, change per bar, volume) as given. Expected values were worked out by hand.
''' </summary>
Public Class VolumeSystemsTwoTests

    ''' <summary>
    ''' Up 30 at volume 1000 (rec 30 = 130), down 20 at 3000 (rec 50 = 110), up 15 at 1000, then
    ''' down 20 at 500 to a lower low (rec 85 = 105) and up 20.
    ''' </summary>
    Private Shared ReadOnly maLegs(,) As Single = {{30, 1, 1000}, {20, -1, 3000}, {15, 1, 1000}, {20, -1, 500}, {20, 1, 1000}}

    ''' <summary>
    ''' As above, but the second fall is 40 bars of 0.7 (rec 105 = 97): slower than the first.
    ''' </summary>
    Private Shared ReadOnly maSlowLegs(,) As Single = {{30, 1, 1000}, {20, -1, 3000}, {15, 1, 1000}, {40, -0.7F, 500}, {20, 1, 1000}}

    Private Shared Function MakeBars(ByVal aLegs(,) As Single) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSVolumeSystemsTwoTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single = 100, fVolume As Single = 1000
        Dim nRec As Integer = 0
        Dim oAdd = Sub()
                       oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},{4}",
                                                New Date(2020, 1, 1).AddDays(nRec), fClose, fClose + 0.5F, fClose - 0.5F, fVolume))
                       nRec += 1
                   End Sub
        oAdd()
        For nLeg As Integer = 0 To aLegs.GetUpperBound(0)
            For i As Integer = 1 To CInt(aLegs(nLeg, 0))
                fClose = CSng(Math.Round(fClose + aLegs(nLeg, 1), 2))
                fVolume = aLegs(nLeg, 2)
                oAdd()
            Next
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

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
        Return oOut.ToString()
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal aLegs(,) As Single, ByVal ParamArray asParams() As String) As String
        Return Host(0, {"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars(aLegs)}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryAndItsPlugins()
        Dim sOut As String = Host(0, "list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSVolumeSystemsTwo.CSystemsLib\s+ID 231, ""Volume Systems 2""", sOut)
        Assert.Matches("system\s+OSVolumeSystemsTwo.CSystemVFOD\s+""Volume Flow Oscillator - Divergence"" \(VFO-D\)", sOut)
    End Sub

    ''' <summary>
    ''' Periods 4: rec 30 has 4 up bars (1); rec 31 one down bar at 3000 against three up at 1000
    ''' (0), rec 32 two and two (-4000 / 8000 = -0.5). Smoothing 2 averages: 0.5 at rec 31, -0.25 at 32.
    ''' </summary>
    <Fact>
    Public Sub VolumeFlowOscillatorIsTheSmoothedSignedVolumeShare()
        Dim sOut As String = Run("CVolumeFlowOscillator", maLegs, "Periods=4", "Smoothing=2")
        Assert.Contains("  2020-01-31  1" & vbLf, sOut.Replace(vbCrLf, vbLf))
        Assert.Contains("  2020-02-01  0.5", sOut)
        Assert.Contains("  2020-02-02  -0.25", sOut)
    End Sub

    ''' <summary>
    ''' Strength over Bandwidth 0.5, clipped to ±1: 1 / 0.5 = 2 -> 1 at rec 30; -0.25 / 0.5 at rec 32.
    ''' </summary>
    <Fact>
    Public Sub VolumeHeatScalesTheStrengthByBandwidthAndClips()
        Dim sOut As String = Run("CVolumeHeatIndicator", maLegs, "Periods=4", "Smoothing=2", "Bandwidth=0.5")
        Assert.Contains("  2020-01-31  1" & vbLf, sOut.Replace(vbCrLf, vbLf))
        Assert.Contains("  2020-02-02  -0.5", sOut)
        Assert.Contains("PlotFullHistogramWithColors recs 0..", sOut)
    End Sub

    ''' <summary>
    ''' Periods 4 at rec 32: (129 + 130) x 1000 + (129 + 128) x 3000 over 8000 = 128.75.
    ''' </summary>
    <Fact>
    Public Sub VolumeWeightedAverageWeighsEachCloseByItsVolume()
        Dim sOut As String = Run("CVolWeightedMA", maLegs, "Periods=4")
        Assert.Contains("  2020-01-11  108.5", sOut)
        Assert.Contains("  2020-02-02  128.75", sOut)
    End Sub

    ''' <summary>
    ''' On the even rise (volume 1000) VWMA(2) - VWMA(4) = 109.5 - 108.5 = 1 at rec 10.
    ''' </summary>
    <Fact>
    Public Sub VolumeWeightedMacdIsTheShortLessTheLongAverage()
        Dim sOut As String = Run("CVolWeightedMACD", maLegs, "Short Periods=2", "Long Periods=4")
        Assert.Contains("  2020-01-11  1" & vbLf, sOut.Replace(vbCrLf, vbLf))
    End Sub

    ''' <summary>
    ''' Raw VFO(4) averaged over 2 and 4: at rec 31 the short average (1 + 0) / 2 = 0.5 drops below
    ''' the long (1 + 1 + 1 + 0) / 4 = 0.75 after both were 1; it crosses back up at rec 51, down at
    ''' 66 and up at 86, one bar after each turn.
    ''' </summary>
    <Fact>
    Public Sub DualVolumeFlowSignalsWhereTheShortAverageCrossesTheLong()
        Dim sOut As String = Run("CSystemDVFC", maLegs, "Raw VFO Periods=4", "1st Moving Avg. Periods=2", "2nd Moving Avg. Periods=4")
        Assert.Contains("rec   31  enuSignalsShort", sOut)
        Assert.Contains("rec   51  enuSignalsLong", sOut)
        Assert.Contains("rec   66  enuSignalsShort", sOut)
        Assert.Contains("rec   86  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' VWMACD(12, 26) against its EMA(9): it turns down through the trigger two bars after the top
    ''' (rec 32) and back up after each turn (59, 75, 90).
    ''' </summary>
    <Fact>
    Public Sub VolumeMacdCrossoverSignalsAtTheTrigger()
        Dim sOut As String = Run("CSystemVMACDC", maLegs)
        Assert.Contains("rec   32  enuSignalsShort", sOut)
        Assert.Contains("rec   59  enuSignalsLong", sOut)
        Assert.Contains("rec   75  enuSignalsShort", sOut)
        Assert.Contains("rec   90  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' Price lows 109.5 (rec 50) then 104.5 (rec 85); VFO lows -0.91 (rec 54) then -0.57 (rec 89): the
    ''' lower price low on a higher VFO low (less volume on the second fall) is a bullish divergence.
    ''' </summary>
    <Fact>
    Public Sub VolumeFlowDivergenceBuysALowerLowOnLessSellingVolume()
        Dim sOut As String = Run("CSystemVFOD", maLegs)
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   92  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' Price lows 109.5 (rec 50) then 96.5 (rec 105); the slower second fall leaves VWMACD lows -3.49
    ''' (rec 51) then -2.88 (rec 84). The pivots 21 bars apart pair only with Pivot Tolerance 25.
    ''' </summary>
    <Fact>
    Public Sub VolumeMacdDivergenceBuysWithinThePivotTolerance()
        Assert.Contains("CreateSignals: 0 signals", Run("CSystemVMACDD", maSlowLegs, "Pivot Tolerance=20"))
        Dim sOut As String = Run("CSystemVMACDD", maSlowLegs, "Pivot Tolerance=25")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec  107  enuSignalsLong", sOut)
    End Sub

End Class
