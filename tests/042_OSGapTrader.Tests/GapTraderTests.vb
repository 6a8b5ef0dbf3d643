<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Gap Trader library run as the host runs it (stubs/Host) on daily bars made here: flat at 100
''' (high 100.5, low 99.5) but for a gap up to 102 that closes down at 101.5 (rec 1), a gap down to
''' 99 that closes up at 101 (rec 2) and a gap down to 97 that closes up at 98 (rec 20), then 98.5
''' and 100 (highs 99 and 100.2). On daily bars the session windows of the intraday jobs cover
''' the whole bar (HostIntradayTests runs them on minute bars). Expected values were worked out by hand.
''' </summary>
Public Class GapTraderTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSGapTraderTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim oSpecial As New Dictionary(Of Integer, String) From {{1, "102,103,101,101.5"}, {2, "99,101.8,98.8,101"},
            {20, "97,98.5,96.5,98"}, {21, "98,99,97.5,98.5"}, {22, "98.5,100.2,98.3,100"}}
        For i As Integer = 0 To 24
            oLines.Add(String.Format("{0:yyyy-MM-dd},{1},1000", New Date(2021, 1, 1).AddDays(i),
                                     If(oSpecial.ContainsKey(i), oSpecial(i), "100,100.5,99.5,100")))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Host(ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString()
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Return Host({"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars()}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryWithItsMenu()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSGapTrader.CSystemsLib\s+ID 0, ""Gap Trader Systems & Indicators""", sOut)
        Assert.Equal("Gap Trader", New CSystemsLib().MenuCategory)
        Assert.Matches("stop\s+OSGapTrader.CStopGapFillTarget\s+""Gaps Fill Target""", sOut)
    End Sub

    <Fact>
    Public Sub GapDistanceIsTheCloseLessThePreviousClose()
        Assert.Contains("2021-01-02  1.5" & vbLf, Run("CIndicatorGapDistance").Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub GapSizeIsTheOpeningGapOverThePreviousClose()
        Assert.Contains("2021-01-02  0.02  0.02", Run("CIndicatorGapSize"))
    End Sub

    <Fact>
    Public Sub GapFillLevelBlendsThePreviousCloseAndTheOpen()
        ' 50% of 100 and 50% of 102.
        Assert.Contains("2021-01-02  101" & vbLf, Run("CIndicatorGapFillLevel", "PartialPercentage=50").Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub OpenRangeUpperCarriesTheHighOfTheWindow()
        Dim sOut As String = Run("CIndicatorOpenRangeUpper").Replace(vbCr, "")
        Assert.Contains("2021-01-02  103" & vbLf & "  2021-01-03  103" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub AdjustedVolumeNeedsMinuteBars()
        Assert.Contains("GetEntryFilterData: returned False", Run("CRTAdjustedVolume"))
    End Sub

    <Fact>
    Public Sub GapOpenFadesTheGapOnTheBarAgainstIt()
        Dim sOut As String = Run("CSystemOpenGap")
        Assert.Contains("CreateSignals: 3 signals", sOut)
        Assert.Contains("rec    1  enuSignalsShort", sOut)
        Assert.Contains("rec    2  enuSignalsLong", sOut)
        Assert.Contains("rec   20  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub GapFillTargetExitsWhereThePriceRegainsThePreviousClose()
        ' Long from rec 20 (gap down from 100): highs 98.5, 99, then 100.2 reach the target 100.
        Assert.Contains("long  entry 2021-01-21 (rec 20) at 98: exit 2021-01-23 (rec 22)", Run("CStopGapFillTarget"))
    End Sub

    <Fact>
    Public Sub RtHllhIsWaveTradersSystemUnderThisLibrary()
        Dim sBars As String = Path.Combine(Path.GetTempPath(), "OSGapTraderTests.intraday.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 233
            fClose = 100 + If(i Mod 10 <= 5, i Mod 10, 10 - i Mod 10) + If(i < 156, 0.4F * (i \ 10), 6.4F - 0.4F * ((i - 156) \ 10))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd HH:mm},{1},{2},{3},{1},1000",
                                     New Date(2021, 3, 1, 9, 30, 0).AddDays(i \ 78).AddMinutes(5 * (i Mod 78)), fClose, fClose + 0.25F, fClose - 0.25F))
        Next
        File.WriteAllLines(sBars, oLines)
        Dim sOut As String = Host("run", GetType(CSystemsLib).Assembly.Location, "CDevRTHLLHSystem", sBars)
        Assert.Contains("system ""GapTrader RT HLLH""", sOut)
        Assert.Contains("CreateSignals: 12 signals", sOut)
        Assert.Contains("rec  102  enuSignalsLong", sOut)
        Assert.Contains("rec  176  enuSignalsShort", sOut)
    End Sub

End Class
