<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The stops run as the host runs them (stubs/Host: long from bar 20, each exit turns the trade the
''' other way on the next bar), on swinging bars made here: closes 116 down 2 a bar to 100 (rec 8),
''' up 2 to 128 (rec 22), down 2.5 to 108 (rec 30), up 2 to 132 (rec 42), down 2 to 112 (rec 52),
''' up 2 to 136 (rec 64), down 2 to 116 (rec 74), up 2 to 140 (rec 86); highs and lows half a point
''' either side of the close.
''' </summary>
Public Class StopsTests

    Friend Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSStopsTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim aSwings(,) As Single = {{9, -2}, {14, 2}, {8, -2.5F}, {12, 2}, {10, -2}, {12, 2}, {10, -2}, {12, 2}}
        Dim fClose As Single = 118
        Dim nRec As Integer
        For nSwing As Integer = 0 To aSwings.GetUpperBound(0)
            For nBar As Integer = 1 To CInt(aSwings(nSwing, 0))
                fClose += aSwings(nSwing, 1)
                oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                         New Date(2020, 1, 1).AddDays(nRec), fClose, fClose + 0.5, fClose - 0.5))
                nRec += 1
            Next
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    ''' <summary>
    ''' Host.exe run of one stop of this library on the bars above; returns what it printed.
    ''' </summary>
    Friend Shared Function HostRun(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CStops_FixedLoss).Assembly.Location, sClass, MakeBars()}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    ''' <summary>
    ''' One row per stop: the first trade's exit as the host prints it. FixedLoss: 2 ATR (about 2.43
    ''' after the first bar's range of 1) under the entry close of 124 is 119.14, first touched by the
    ''' low of 117.5 on rec 26. NBar: 10 bars after entry. NextPivotPoint: the peak at rec 22.
    ''' Inactivity: the 1 ATR gain comes on rec 22, so the trade is never closed for inactivity.
    ''' BreakEven: the 2 ATR threshold (128.86) is first reached on rec 41; the stop then sits 1 ATR
    ''' over the entry (126.43), hit by the low of 125.5 on rec 45.
    ''' </summary>
    <Theory>
    <InlineData("CStops_FixedLoss", "long  entry 2020-01-21 (rec 20) at 124: exit 2020-01-27 (rec 26) at level 119.14 [enuStopFixedLoss]")>
    <InlineData("CStops_FixedProfit", "long  entry 2020-01-21 (rec 20) at 124: exit 2020-03-04 (rec 63) at level 0 [enuStopFixedProfit]")>
    <InlineData("CStops_BreakEven", "long  entry 2020-01-21 (rec 20) at 124: exit 2020-02-15 (rec 45) at level 126.43 [enuStopBreakEven]")>
    <InlineData("CStops_TrailingProfit", "long  entry 2020-01-21 (rec 20) at 124: exit 2020-03-08 (rec 67) at level 130.64 [enuStopProfitTrail]")>
    <InlineData("CStops_Inactivity", "long  entry 2020-01-21 (rec 20) at 124: no exit up to the last bar")>
    <InlineData("CStops_NBar", "long  entry 2020-01-21 (rec 20) at 124: exit 2020-01-31 (rec 30) at level 0 [enuStopNBar]")>
    <InlineData("CStops_MovingAvg", "long  entry 2020-01-21 (rec 20) at 124: exit 2020-01-29 (rec 28) at level 115.62 [enuStopMovAvgXOver]")>
    <InlineData("CStops_2MovingAvg", "long  entry 2020-01-31 (rec 30) at 108: exit 2020-02-18 (rec 48) at level 121.2 [enuStop2MovAvgXOver]")>
    <InlineData("CStops_Eights", "long  entry 2020-01-21 (rec 20) at 124: exit 2020-01-25 (rec 24) at level 124 [enuStopEights]")>
    <InlineData("CStops_TrailingPivotPoint", "long  entry 2020-01-21 (rec 20) at 124: no exit up to the last bar, level 114.28")>
    <InlineData("CStops_NextPivotPoint", "short entry 2020-01-24 (rec 23) at 125.5: exit 2020-01-31 (rec 30) at level 0 [enuStopNextPivot]")>
    Public Sub StopExitsTheFirstTrade(ByVal sClass As String, ByVal sExpected As String)
        Assert.Contains(sExpected, HostRun(sClass))
    End Sub

    <Fact>
    Public Sub NBarExitsAfterTheBarsGiven()
        Assert.Contains("exit 2020-01-26 (rec 25) at level 0 [enuStopNBar]", HostRun("CStops_NBar", "Bars=5"))
    End Sub

    ''' <summary>
    ''' The session boundary stop works on minute bars only, so on daily bars it never exits; the
    ''' reversing-signals exit is left to the host and never exits either.
    ''' </summary>
    <Theory>
    <InlineData("CStops_TimeBoundary")>
    <InlineData("CStops_ReversingSignals")>
    Public Sub StopNeverExitsOnDailyBars(ByVal sClass As String)
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 124: no exit up to the last bar", HostRun(sClass))
    End Sub

    ''' <summary>
    ''' The pivot stops need a pivot before the entry, which the medium-term zig-zag confirms from rec
    ''' 37 on, later than the host's first entry; so these call CalculateExit as the host does, on a
    ''' short from rec 45: the last peak then known is rec 22 (high 128.5), plus a cushion of half an
    ''' ATR gives 129.78, first reached by the high of 130.5 on rec 61.
    ''' </summary>
    <Fact>
    Public Sub FixedLossPivotPointStopsAboveTheLastPeak()
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(MakeBars())
        Dim oStop As INSStops = New CStops_FixedLossPivotPoint()
        Dim tExit As New INSStops.TypeExitInfo
        Dim anLong(oDP.NumRec - 1) As Short
        Dim anShort(oDP.NumRec - 1) As Short
        tExit.nExitBar = oDP.NumRec - 1
        oStop.CalculateExit(False, oDP, New OSIndi.CIndicatorLib(), 45, oDP.Close(45), False, anLong, anShort, tExit)
        Assert.Equal(61, tExit.nExitBar)
        Assert.Equal(129.78F, tExit.fCurrentLossLevel, 2)
        Assert.Equal(CInt(enuStops.enuStopLossPivot), tExit.nSigExit)
    End Sub

    ''' <summary>
    ''' A trade longer than Max Bars (rec 20 to 40, cap 5) is drawn up to the cap, and the later
    ''' short from rec 45 is drawn too.
    ''' </summary>
    <Theory>
    <InlineData(GetType(CStops_BreakEven), 3)>
    <InlineData(GetType(CStops_Eights), 2)>
    <InlineData(GetType(CStops_TrailingProfit), 3)>
    <InlineData(GetType(CStops_FixedLoss), 2)>
    <InlineData(GetType(CStops_FixedProfit), 2)>
    Public Sub PlotDrawsTradesAfterOneLongerThanMaxBars(ByVal tStop As Type, ByVal nMaxBars As Integer)
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(MakeBars())
        Dim oStop As CStopBase = CType(Activator.CreateInstance(tStop), CStopBase)
        Dim oSignals As New OSUtility.CSignals()
        oSignals.AddSignal(enuSignals.enuSignalsLong, oDP.Close(20), 20)
        oSignals.AddSignal(enuSignals.enuSignalsExit, 40)
        oSignals.AddSignal(enuSignals.enuSignalsShort, oDP.Close(45), 45)
        oSignals.AddSignal(enuSignals.enuSignalsExit, 50)
        oStop.ParameterValue(nMaxBars) = 5
        Dim afX()() As Single = Nothing, afY()() As Single = Nothing, anStyle() As Short = Nothing, anPoints() As Integer = Nothing
        Dim nCurves As Integer = oStop.GetPlotInfo(oDP, oSignals, New OSIndi.CIndicatorLib(), Nothing, Nothing, afX, afY, anStyle, anPoints)
        Assert.Contains(25.0F, afX.Take(nCurves).SelectMany(Function(a) a))
        Assert.Contains(45.0F, afX.Take(nCurves).SelectMany(Function(a) a))
    End Sub

    <Theory>
    <InlineData(GetType(CStops_NBar))>
    <InlineData(GetType(CStops_Inactivity))>
    <InlineData(GetType(CStops_TimeBoundary))>
    Public Sub IntegerParameterOfTwoToThe31IsRejected(ByVal tStop As Type)
        Dim oStop As CPlottableBase = CType(Activator.CreateInstance(tStop), CPlottableBase)
        Dim sError As String = ""
        oStop.ParameterValue(0) = 2147483648.0F
        Assert.False(oStop.ValidParameters(sError))
        Assert.Equal("Invalid Parameter", sError)
    End Sub

    <Fact>
    Public Sub EightsCalculateParamEndsOnANegativeBand()
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(MakeBars())
        Dim oStop As New CStops_Eights()
        oStop.Unit = enuPriceUnit.enuPriceUnitPoints
        oStop.ParameterValue(0) = -1
        Assert.True(Threading.Tasks.Task.Run(Sub() oStop.CalculateParam(124, 120, oDP, New OSIndi.CIndicatorLib(), 20, 40, True)).Wait(10000))
    End Sub

    ''' <summary>
    ''' A short from rec 25, before the zig-zag knows a peak, is not stopped out on its entry bar:
    ''' once the peak of rec 22 (high 128.5) is known, the stop sits half an ATR above it, 129.76,
    ''' first reached by the high of 130.5 on rec 41.
    ''' </summary>
    <Fact>
    Public Sub TrailingPivotPointShortBeforeAnyPivot()
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(MakeBars())
        Dim oStop As INSStops = New CStops_TrailingPivotPoint()
        Dim tExit As New INSStops.TypeExitInfo
        Dim anAdvisor(oDP.NumRec - 1) As Short
        tExit.nExitBar = oDP.NumRec - 1
        oStop.CalculateExit(False, oDP, New OSIndi.CIndicatorLib(), 25, oDP.Close(25), False, anAdvisor, anAdvisor, tExit)
        Assert.Equal(41, tExit.nExitBar)
        Assert.Equal(129.76F, tExit.fCurrentLossLevel, 2)
    End Sub

End Class
