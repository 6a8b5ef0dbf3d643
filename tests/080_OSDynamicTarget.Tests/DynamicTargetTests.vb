<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Dynamic Profit library run as the host runs it (stubs/Host), on swings made here: closes
''' from 100 up 2 a bar to 140 (rec 19), down 2 a bar to 100 (rec 39), five times over (peaks on
''' recs 19, 59 ... 179, troughs on recs 39, 79 ... 159); each bar opens at its close and spans
''' half a point either side, so the true range (the ATR) is 2.5.
''' </summary>
Public Class DynamicTargetTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSDynamicTargetTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single = 100
        For nRec As Integer = 0 To 199
            fClose += If((nRec \ 20) Mod 2 = 0, 2, -2)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(nRec), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Host(ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Return Host({"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars()}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryItsIndicatorsAndStops()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSDynamicTarget.CSystemsLib\s+ID 234, ""Dynamic Profit""", sOut)
        For Each sName As String In {"""Pivot Direction Indicator"" (PD)", """Pivot Target Indicator"" (PT)", """Predicted Target""",
                                     """Custom Target""", """Dynamic Eights Stop""", """Ratio Loss Stop"""}
            Assert.Contains(sName, sOut)
        Next
    End Sub

    ''' <summary>
    ''' A pivot is confirmed when the close moves 1 ATR (2.5) back from the extreme: the peak of rec
    ''' 99 (140) on rec 101 (136 under 137.5; rec 100's 138 is not), the trough of rec 119 on rec
    ''' 121. The line reads 0 until the pivot history holds two pivots of each kind.
    ''' </summary>
    <Fact>
    Public Sub PivotDirectionTurnsOnTheBarAPivotIsConfirmed()
        Dim sOut As String = Run("CPivotDirection")
        Assert.Contains("2020-01-20  0" & vbLf, sOut.Replace(vbCrLf, vbLf))
        Assert.Contains("2020-04-10  0" & vbLf & "  2020-04-11  -1" & vbLf, sOut.Replace(vbCrLf, vbLf))
        Assert.Contains("2020-04-30  -1" & vbLf & "  2020-05-01  1" & vbLf, sOut.Replace(vbCrLf, vbLf))
    End Sub

    ''' <summary>
    ''' The targets are computed on each bar a pivot is confirmed and carried to the next one. On
    ''' rec 121 the trough of rec 119 (low 99.5) is confirmed; the last five swings between the
    ''' pivots are all 41 points (140.5 - 99.5), so the long target is 99.5 + 75 % of 41 = 130.25.
    ''' The short target starts from the high since that trough (104.5, rec 121): legs 5 and four
    ''' of 41 average 33.8, so 104.5 - 25.35 = 79.15. Before the first confirmation (rec 41) both
    ''' read 0.
    ''' </summary>
    <Fact>
    Public Sub PivotTargetSitsThreeQuartersOfTheAverageSwingFromThePivot()
        Dim sOut As String = Run("CPivotTarget").Replace(vbCrLf, vbLf)
        Assert.Contains("  2020-02-10  0  0" & vbLf & "  2020-02-11  115.25  100.75" & vbLf, sOut)
        Assert.Contains("  2020-04-30  157.25  109.75" & vbLf & "  2020-05-01  130.25  79.15" & vbLf, sOut)
        Assert.Contains("  2020-05-20  130.25  79.15" & vbLf & "  2020-05-21  160.85  109.75" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Custom Target exits at the target of the entry bar: a short on rec 57 (close 136) at the
    ''' 100.75 set on rec 41, reached on rec 79; the long on rec 80 at 139.25, reached by the high
    ''' of rec 99. Predicted Target with Fibonacci number 1 takes 38 % of the swing, so its short
    ''' on rec 57 aims at 104.5 - 0.38 * 5 = 102.6 and exits a bar earlier.
    ''' </summary>
    <Fact>
    Public Sub TargetStopsExitWhereThePriceReachesTheirTarget()
        Dim sOut As String = Run("CStopCustomTarget")
        Assert.Matches("short entry 2020-02-27 \(rec 57\) at 136: exit 2020-03-20 \(rec 79\)[^\n]*\[enuStopProfitPivot\]", sOut)
        Assert.Matches("long  entry 2020-03-21 \(rec 80\) at 102: exit 2020-04-09 \(rec 99\)[^\n]*\[enuStopProfitPivot\]", sOut)
        sOut = Run("CPredictedTarget")
        Assert.Matches("short entry 2020-02-27 \(rec 57\) at 136: exit 2020-03-19 \(rec 78\)[^\n]*\[enuStopProfitPivot\]", sOut)
    End Sub

    ''' <summary>
    ''' A first trade entering on bar 0 has no bar before it, so the stops skip it and still draw
    ''' the trades after it: the short from rec 57 gets its line.
    ''' </summary>
    <Theory>
    <InlineData(GetType(CPredictedTarget))>
    <InlineData(GetType(CStopCustomTarget))>
    <InlineData(GetType(CStopDynamicEights))>
    <InlineData(GetType(CStopRatioLoss))>
    Public Sub PlotDrawsTheTradesAfterOneEnteringOnBarZero(ByVal tStop As Type)
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(MakeBars())
        Dim oStop As EldeLin.CStopBase = CType(Activator.CreateInstance(tStop), EldeLin.CStopBase)
        Dim oSignals As New OSUtility.CSignals(), anAdvisor(oDP.NumRec - 1) As Short
        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, oDP.Close(0), 0)
        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsExit, 10)
        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, oDP.Close(57), 57)
        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsExit, 79)
        Dim oPlot As New Global.Host.CPlotRecorder(oDP), oOut As New StringWriter(), oOld As TextWriter = Console.Out
        oStop.Plot(oDP, oSignals, New OSIndi.CIndicatorLib(), oPlot, anAdvisor, anAdvisor)
        Console.SetOut(oOut)
        oPlot.Print(oDP)
        Console.SetOut(oOld)
        Assert.Contains("rec 57 at", oOut.ToString())
    End Sub

    ''' <summary>
    ''' Predicted Target's summary gives the Fibonacci fraction as a percentage: number 1 is 38 %.
    ''' </summary>
    <Fact>
    Public Sub PredictedTargetSummaryStatesTheLevelInPercent()
        Assert.Equal("Target stop set at the  38% Fibonacci Level.", New CPredictedTarget().Summary)
    End Sub

End Class
