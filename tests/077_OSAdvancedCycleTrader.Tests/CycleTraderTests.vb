<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the library run as the host runs it (stubs/Host), on bars made here (160 days from
''' 2020-01-01). Sine: closes on a sine of period 20 around 100 (amplitude 5), crests on recs 5, 25,
''' 45..., troughs on 15, 35...; bars span half a point either side. Trend: closes 100 to rec 59, up 1
''' a bar to 140 (rec 99), then 140; each close 0.3 off on alternate bars, bars 0.1 either side.
''' </summary>
Public Class CycleTraderTests

    Private Shared Function MakeBars(ByVal sName As String, ByVal fnClose As Func(Of Integer, Double), ByVal fSpan As Double) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSAdvancedCycleTraderTests." & sName & ".csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To 159
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.0000},{2:0.0000},{3:0.0000},{1:0.0000},1000",
                                     New Date(2020, 1, 1).AddDays(i), fnClose(i), fnClose(i) + fSpan, fnClose(i) - fSpan))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Sine(ByVal nPeriod As Integer) As String
        Return MakeBars("sine" & nPeriod, Function(i) 100 + 5 * Math.Sin(2 * Math.PI * i / nPeriod), 0.5)
    End Function

    Private Shared Function Trend() As String
        Return MakeBars("trend", Function(i) If(i < 60, 100, If(i < 100, 100 + (i - 59), 140)) + If(i Mod 2 = 1, 0.3, -0.3), 0.1)
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal sBars As String, ByVal ParamArray asParams() As String) As String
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
    Public Sub ListShowsTheLibraryAndItsParameters()
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"list", GetType(CSystemsLib).Assembly.Location}))
        Finally
            Console.SetOut(oOld)
        End Try
        Assert.Matches("library\s+OSAdvancedCycleTrader.CSystemsLib\s+ID 239, ""Advanced Cycle Trader""", oOut.ToString())
        Assert.Matches("""Market Mode"" \(MMI\)\s+Min Periods = 15\s+Max Periods = 25\s+Trend Level = 0.25\s+Smoothing = 20", oOut.ToString())
    End Sub

    ''' <summary>
    ''' ADX climbs through the trend and sinks on the flat after it; with Max Periods 40 (warm-up
    ''' 3 x 40 = 120 bars) the bar it falls back through the level (rec 131 for level 50, 50.86 to
    ''' 49.76) has +DI (55.88) over -DI (31.18), so the entry is long.
    ''' </summary>
    <Fact>
    Public Sub AdaptADXEntersWithTheDIsWhenADXFallsThroughTheLevel()
        Dim sOut As String = Run("CSystemAdaptADX", Trend(), "ADX Level=50", "Max Periods=40")
        Assert.Matches("CreateSignals: 1 signals[^\n]*\s+2020-05-11  rec  131  enuSignalsLong", sOut)
        Assert.Contains("2020-05-10  50.8558" & vbLf & "    2020-05-11  49.7586", sOut.Replace(vbCrLf, vbLf))
        Assert.Contains("2020-05-11  55.8783", sOut)
    End Sub

    ''' <summary>
    ''' Highs run over the upper band in the climb; the short comes when the band has caught up and
    ''' the high is back inside it (rec 88). The flat bars stay inside both bands, which are drawn
    ''' from their first value (Max Periods - 1, rec 49) on.
    ''' </summary>
    <Fact>
    Public Sub AdaptBollingerShortsWhenTheHighComesBackInside()
        Dim sOut As String = Run("CSystemAdaptBOLC", Trend())
        Assert.Matches("CreateSignals: 1 signals[^\n]*\s+2020-03-29  rec   88  enuSignalsShort", sOut)
        Assert.Matches("PlotPriceIndicator recs 49..159\s+2020-02-19  100.58\s[\s\S]*PlotPriceIndicator recs 49..159\s+2020-02-19  99.4335\s", sOut)
    End Sub

    ''' <summary>
    ''' The adaptive CCI crosses back under +100 after each crest and over -100 after each trough;
    ''' the host reads the signals after the warm-up (2 x Max Periods + 1 = 101 bars).
    ''' </summary>
    <Fact>
    Public Sub AdaptCCICrossoverShortsAfterCrestsAndLongsAfterTroughs()
        Dim sOut As String = Run("CSystemAdaptCCIC", Sine(20))
        Assert.Matches("CreateSignals: 6 signals[^\n]*\s+2020-04-15  rec  105  enuSignalsShort\s+2020-04-25  rec  115  enuSignalsLong", sOut)
        Assert.Contains("rec  155  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' CCI peaks over +100 and troughs under -100 are traded from 2 x Max Periods - 1 (rec 99) on,
    ''' alternately.
    ''' </summary>
    <Fact>
    Public Sub AdaptCCIPeaksTradesTurnsBeyondTheLevels()
        Dim sOut As String = Run("CSystemAdaptCCIP", Sine(20))
        Assert.Matches("CreateSignals: 6 signals[^\n]*\s+2020-04-14  rec  104  enuSignalsShort\s+2020-04-24  rec  114  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' The adaptive RSI rises back through 30 two bars after each trough (long) and falls back
    ''' through 70 two bars after each crest (short), from Max Periods on; the peaks system takes
    ''' the turn a bar earlier.
    ''' </summary>
    <Fact>
    Public Sub AdaptRSICrossoverAndPeaks()
        Dim sOut As String = Run("CSystemAdaptRSIC", Sine(20))
        Assert.Matches("CreateSignals: 11 signals[^\n]*\s+2020-02-27  rec   57  enuSignalsLong\s+2020-03-08  rec   67  enuSignalsShort", sOut)
        sOut = Run("CSystemAdaptRSIP", Sine(20))
        Assert.Matches("CreateSignals: 11 signals[^\n]*\s+2020-02-26  rec   56  enuSignalsLong\s+2020-03-07  rec   66  enuSignalsShort", sOut)
    End Sub

    ''' <summary>
    ''' The adaptive RSI tops at each crest and bottoms at each trough.
    ''' </summary>
    <Fact>
    Public Sub AdaptiveRSITurnsWithTheCycle()
        Dim sOut As String = Run("CAdaptRelStrengthIndex", Sine(20))
        Assert.Matches("2020-04-14  72.4674\s+2020-04-15  73.1198\s+2020-04-16  71.2589", sOut)
        Assert.Matches("2020-04-24  27.5382\s+2020-04-25  26.8857\s+2020-04-26  28.7464", sOut)
        Assert.Contains("PlotFullIndicator recs 0..159", sOut)
    End Sub

    ''' <summary>
    ''' Market mode is 0 on the flat (the band-pass filter passes no 2-bar zigzag), over +1 (trend up)
    ''' through the climb, and sinks back after it.
    ''' </summary>
    <Fact>
    Public Sub MarketModeShowsTheTrend()
        Dim sOut As String = Run("CMarketMode", Trend())
        Assert.Matches("2020-03-10  0\s+2020-03-11  1.6816", sOut)
        Assert.Contains("2020-04-09  5.1975", sOut)
        Assert.Contains("2020-06-07  -0.6153", sOut)
    End Sub

    ''' <summary>
    ''' The spectrum's dominant period is the bars' cycle: 12.02 (the line nearest 12) on a 12-bar
    ''' sine, from the first record with a full window (71); each line is measured at its own
    ''' frequency (one over its period), over every bar of the window.
    ''' </summary>
    <Fact>
    Public Sub SpectrumFindsTheCycleLength()
        Dim sOut As String = Run("CSpectrumIndicator", Sine(12))
        Assert.Matches("2020-03-11  0\s+2020-03-12  12.02\s", sOut)
        Assert.Contains("2020-06-08  12.02", sOut)
    End Sub

End Class
