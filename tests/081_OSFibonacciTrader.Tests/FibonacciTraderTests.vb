<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Fibonacci Trader library run as the host runs it (stubs/Host run), on swings made here: 60
''' bars at 100, then legs of up to 1 a bar through the given closes; each bar spans 0.5 either
''' side of its close, so a swing's pivot is its last close +/- 0.5.
''' </summary>
Public Class FibonacciTraderTests

    Private Shared Function Swings(ByVal sName As String, ByVal ParamArray afTo() As Double) As String
        Dim oClose As New List(Of Double)(Enumerable.Repeat(100.0, 60))
        For Each fTo As Double In afTo
            Do While oClose(oClose.Count - 1) <> fTo
                Dim fLast As Double = oClose(oClose.Count - 1)
                oClose.Add(If(Math.Abs(fTo - fLast) <= 1, fTo, fLast + Math.Sign(fTo - fLast)))
            Loop
        Next
        oClose.AddRange(Enumerable.Repeat(afTo(afTo.Length - 1), 3))
        Dim sPath As String = Path.Combine(Path.GetTempPath(), sName & ".bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To oClose.Count - 1
            oLines.Add(String.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                       New DateTime(2020, 1, 1).AddDays(i), oClose(i), oClose(i) + 0.5, oClose(i) - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    ''' <summary>X 100 (rec 79), A 120 (rec 98), B 107.64 (rec 110), C 113.82 (rec 116), D 104.28 (rec 125), then up to 112.</summary>
    Private Shared Function Gartley() As String
        Return Swings("FibGartley", 110, 100.5, 119.5, 108.14, 113.32, 104.78, 112)
    End Function

    Private Shared Function HostRun(ByVal sClass As String, ByVal sBars As String, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, sBars}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    <Fact>
    Public Sub FibTouchGoesLongWhereTheRallyCrossesTheExtension()
        ' Low 103.5 (rec 95) after high 110.5 (rec 89): level 103.5 + 1.618 * 7 = 114.826. Rec 106
        ' (close 115) has its 2-bar high 115.5 over it and its 2-bar low 113.5 more than half an ATR under it.
        Dim sOut As String = HostRun("CSysFibTouch", Swings("FibTouch", 110, 100, 110, 104, 118))
        Assert.Contains("CreateSignals: 1 signals" & vbLf & "  2020-04-16  rec  106  enuSignalsLong" & vbLf, sOut)
        Assert.Contains("CreatePlot:" & vbLf & "  PlotPriceLine rec 95 at 103.5 to rec 106 at 115.5" & vbLf &
                        "  PlotPriceLine rec 89 at 110.5 to rec 95 at 103.5" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub HarmonicPatternsFindsAGartleyOnTheBounceOffD()
        ' XB 0.618, AC 0.5, XD 0.786, BD 1.54 (nearest 1.618): a Gartley; every pattern is on by default.
        Dim sOut As String = HostRun("CSysHarmonicPatterns", Gartley())
        Assert.Contains("AB=CD=-1, Bat=-1, Butterfly=-1, Crab=-1, Gartley=-1, 5-0=-1", sOut)
        Assert.Contains("CreateSignals: 1 signals" & vbLf & "  2020-05-06  rec  126  enuSignalsLong" & vbLf, sOut)
        Assert.Contains("  PlotPriceLine rec 116 at 113.82 to rec 125 at 104.28" & vbLf &
                        "  PlotPriceLine rec 116 at 113.82 to rec 110 at 107.64" & vbLf &
                        "  PlotPriceLine rec 98 at 120 to rec 110 at 107.64" & vbLf &
                        "  PlotPriceLine rec 98 at 120 to rec 79 at 100" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub HarmonicPatternsSkipsAPatternSwitchedOff()
        Assert.Contains("CreateSignals: 0 signals", HostRun("CSysHarmonicPatterns", Gartley(), "Gartley=0"))
    End Sub

    <Fact>
    Public Sub HarmonicRetracementMarksEachLegsRatioAndTheRightHandLevels()
        ' B retraces 0.618 of XA, C 0.5 of AB, D 1.618 of BC (1.54 is nearest it): ticks at 107.64,
        ' 113.82 and 113.82 - 1.618 * 6.18; then levels from D 104.28 up by 9.54 times each ratio.
        Dim sOut As String = HostRun("CIndHarmonicRetracement", Gartley())
        Assert.Contains("  PlotPriceLine rec 109 at 107.64 to rec 111 at 107.64" & vbLf, sOut)
        Assert.Contains("  PlotPriceLine rec 115 at 113.82 to rec 117 at 113.82" & vbLf, sOut)
        Assert.Contains("  PlotPriceLine rec 124 at 103.8208 to rec 126 at 103.8208" & vbLf, sOut)
        Assert.Contains("  PlotPriceLine rec 125 at 107.9052 to rec 136 at 107.9052" & vbLf, sOut)
        Assert.Contains("  PlotPriceLine rec 125 at 138.7957 to rec 136 at 138.7957" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub HarmonicRetracementTakesTheLeastAtrPeriodsOfTwo()
        ' 2 is the parameter's declared minimum and optimisation start.
        Assert.Contains("  PlotPriceLine rec 109 at 107.64 to rec 111 at 107.64" & vbLf, HostRun("CIndHarmonicRetracement", Gartley(), "ATR Periods=2"))
    End Sub

End Class
