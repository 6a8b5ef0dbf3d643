<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the library run as the host runs it (stubs/Host), on bars made here: closes on a
''' sine of period 20 around 100 (amplitude 5), crests on recs 5, 25, 45..., troughs on 15, 35, 55...;
''' every bar spans half a point either side of its close. The focused period found on them is 20.
''' </summary>
Public Class CycleTraderTwoTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSAdvancedCycleTraderTwoTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Double
        For i As Integer = 0 To 159
            fClose = 100 + 5 * Math.Sin(2 * Math.PI * i / 20)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.0000},{2:0.0000},{3:0.0000},{1:0.0000},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Host(ByVal nExpected As Integer, ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(nExpected, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString()
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Return Host(0, {"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars()}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryAndItsParameters()
        Dim sOut As String = Host(0, "list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSAdvancedCycleTraderTwo.CSystemsLib\s+ID 253, ""Advanced Cycle Trader 2""", sOut)
        Assert.Matches("""Focused Relative Strength Index System"" \(FRSI\)\s+Min Periods = 6\s+Max Periods = 50\s+Low Level = 30\s+High Level = 70", sOut)
        Assert.Matches("""OptiSmooth Filter"" \(OSF\)\s+Periods = 10", sOut)
    End Sub

    ''' <summary>
    ''' The CCI over the 20-bar cycle peaks a little over 100 at each crest: a short as it falls back
    ''' through +100 two bars after the crest, a long as it rises through -100 after the trough, as
    ''' the description says. Values from rec 39 (Max Periods - 1), 0 on rec 40 where the sine is at 100.
    ''' </summary>
    <Fact>
    Public Sub FocusedCCIShortsBackThroughPlusLevelAndLongsThroughMinusLevel()
        Dim sOut As String = Run("CSystemFocusedCCI", "Max Periods=40")
        ' The host reads the signals after the warm-up, 2 x Max Periods + 1 = 81 bars.
        Assert.Matches("CreateSignals: 8 signals[^\n]*\s+2020-03-28  rec   87  enuSignalsShort\s+2020-04-07  rec   97  enuSignalsLong", sOut)
        Assert.Contains("rec  157  enuSignalsLong", sOut)
        Assert.Matches("PlotFullIndicator recs 39..159\s+2020-02-09  -31.8136\s+2020-02-10  0\s", sOut)
    End Sub

    ''' <summary>
    ''' The RSI over half the cycle (10 changes) is 100 at the crest and 0 at the trough: a short as it
    ''' falls through 70 four bars after the crest, a long as it rises through 30 after the trough.
    ''' It is 50 on rec 40, where the last 10 changes cancel.
    ''' </summary>
    <Fact>
    Public Sub FocusedRSIShortsThroughHighLevelAndLongsThroughLowLevel()
        Dim sOut As String = Run("CSystemFocusedRSI", "Max Periods=40")
        Assert.Matches("CreateSignals: 12 signals[^\n]*\s+2020-02-19  rec   49  enuSignalsShort\s+2020-02-29  rec   59  enuSignalsLong", sOut)
        Assert.Matches("PlotFullIndicator recs 40..159\s+2020-02-10  50\s", sOut)
    End Sub

    ''' <summary>
    ''' SmoothD (short less long OptiSmooth) and its trigger start together on rec 35 (26 + 9); the
    ''' line turns over just after each crest and trough and crosses its trigger there.
    ''' </summary>
    <Fact>
    Public Sub SmoothDSystemSignalsOnTriggerCrossings()
        Dim sOut As String = Run("CSystemSmoothD")
        Assert.Matches("CreateSignals: 13 signals[^\n]*\s+2020-02-07  rec   37  enuSignalsLong\s+2020-02-17  rec   47  enuSignalsShort", sOut)
        Assert.Matches("PlotFullIndicator recs 35..159\s+2020-02-05  -3.8337", sOut)
    End Sub

    ''' <summary>
    ''' The SmoothD indicator draws the same line as the system, both lines from the first record
    ''' that holds a value (rec 35) on.
    ''' </summary>
    <Fact>
    Public Sub SmoothDIndicatorDrawsTheLineAndItsTrigger()
        Dim sOut As String = Run("CSmoothD")
        Assert.Matches("PlotFullIndicator recs 35..159\s+2020-02-05  -3.8337\s[\s\S]*PlotFullIndicator recs 35..159\s+2020-02-05  -2.7673\s", sOut)
    End Sub

    ''' <summary>
    ''' OptiSmooth starts on the first two closes and then follows the cycle: a 10-period cut-off
    ''' passes the 20-bar cycle nearly whole, a 60-period one flattens it.
    ''' </summary>
    <Fact>
    Public Sub OptiSmoothFollowsTheCycleUnderItsCutOff()
        Dim sOut As String = Run("COptiSmooth")
        Assert.Matches("PlotPriceIndicator recs 0..159\s+2020-01-01  100\s+2020-01-02  101.5451", sOut)
        Dim afData() As Single = Nothing, afDummy() As Single = Nothing
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(MakeBars())
        Dim oFilter As New COptiSmooth()
        Assert.True(oFilter.GetEntryFilterData(oDP, Nothing, afData, afDummy, False))
        Assert.InRange(afData.Skip(100).Max(), 104.0F, 106.0F)
        oFilter.ParameterValue(0) = 60
        Assert.True(oFilter.GetEntryFilterData(oDP, Nothing, afData, afDummy, False))
        Assert.InRange(afData.Skip(100).Max(), 100.0F, 101.0F)
    End Sub

End Class
