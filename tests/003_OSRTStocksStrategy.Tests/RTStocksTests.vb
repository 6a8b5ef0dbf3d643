<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the RT Stocks library run as the host runs it (stubs/Host), on bars made here. Each
''' bar opens at the prior close and spans a fixed amount past both, so no bar gaps unless a test
''' asks for one. Expected records and levels were worked out from the bars.
''' </summary>
Public Class RTStocksTests

    ''' <summary>
    ''' Writes the closes as bars spanning fSpan past the open and close; nGapRec opens fGap away from
    ''' the prior close.
    ''' </summary>
    Private Shared Function MakeBars(ByVal sName As String, ByVal afClose As IEnumerable(Of Single), ByVal fSpan As Single,
                                     Optional ByVal nGapRec As Integer = -1, Optional ByVal fGap As Single = 0) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSRTStocksTests." & sName & ".csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim afC() As Single = afClose.ToArray()
        For i As Integer = 0 To afC.Length - 1
            Dim fOpen As Single = afC(Math.Max(0, i - 1)) + If(i = nGapRec, fGap, 0)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{4:0.00},1000",
                                     New Date(2020, 1, 1).AddDays(i), fOpen, Math.Max(fOpen, afC(i)) + fSpan, Math.Min(fOpen, afC(i)) - fSpan, afC(i)))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    ''' <summary>
    ''' 30 bars wiggling half a point about 100, 15 bars down 1 a bar, 20 up, 15 down; each bar spans
    ''' 0.1 past open and close, so a 12-bar range over a leg is 8 to 10 times the average bar (1.2).
    ''' </summary>
    Private Shared Function SnapBars(Optional ByVal nGapRec As Integer = -1, Optional ByVal fGap As Single = 0) As String
        Dim afC As New List(Of Single)(Enumerable.Range(0, 30).Select(Function(i) CSng(If(i Mod 2 = 0, 99.5, 100.5))))
        For Each nStep As Integer In {-1, 1, -1}
            For n As Integer = 1 To If(nStep > 0, 20, 15)
                afC.Add(afC(afC.Count - 1) + nStep)
            Next
        Next
        Return MakeBars("snap", afC, 0.1, nGapRec, fGap)
    End Function

    ''' <summary>
    ''' 60 bars swinging 1.5 about 100 every 10 bars (highs 102.43, lows 97.57, each bar spans 1
    ''' more), then 15 bars moving 1.5 a bar in the direction fStep gives.
    ''' </summary>
    Private Shared Function RangeBars(ByVal fStep As Single) As String
        Dim afC As New List(Of Single)(Enumerable.Range(0, 60).Select(Function(i) CSng(100 + 1.5 * Math.Sin(2 * Math.PI * i / 10))))
        For n As Integer = 1 To 15
            afC.Add(afC(afC.Count - 1) + fStep)
        Next
        Return MakeBars("range" & Math.Sign(fStep), afC, 1)
    End Function

    Private Shared Function Host(ByVal nExpected As Integer, ByVal ParamArray asArgs() As String) As String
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

    Private Shared Function Run(ByVal sClass As String, ByVal sBars As String, ByVal ParamArray asParams() As String) As String
        Return Host(0, {"run", GetType(CSystemsLib).Assembly.Location, sClass, sBars}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryAndBothSystems()
        Dim sOut As String = Host(0, "list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSRTStocksStrategy.CSystemsLib\s+ID 222, ""RT Stocks Strategy Suite""", sOut)
        Assert.Matches("system\s+OSRTStocksStrategy.CSystemRTBreakaway\s+""RT Breakaway"" \(RTB\)\s+Range Size = 2.5", sOut)
        Assert.Matches("system\s+OSRTStocksStrategy.CSystemRTSnapback\s+""RT Snapback"" \(RTS\)\s+Range Size = 6", sOut)
    End Sub

    <Fact>
    Public Sub BreakawayBuysWhereAQuietRangeBreaksResistance()
        ' The close of rec 62 (103.62) ends past the line at 102.43 plus its band; the 12-bar range
        ' before it is 2.04 average bars.
        Dim sOut As String = Run("CSystemRTBreakaway", RangeBars(1.5))
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   62  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub BreakawaySellsWhereSupportBreaks()
        Dim sOut As String = Run("CSystemRTBreakaway", RangeBars(-1.5))
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   61  enuSignalsShort", sOut)
    End Sub

    <Fact>
    Public Sub BreakawayKeepsNoBreakAfterARangeWiderThanRangeSize()
        Assert.Contains("CreateSignals: 0 signals", Run("CSystemRTBreakaway", RangeBars(1.5), "Range Size=2"))
    End Sub

    <Fact>
    Public Sub SnapbackKeepsTheRsiCrossesAfterAStretchedRange()
        ' RSI(9) climbs back over 30 on rec 47 and falls back under 70 on rec 67; the 12 bars before
        ' each span 10.2, 8.5 average bars.
        Dim sOut As String = Run("CSystemRTSnapback", SnapBars())
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   47  enuSignalsLong", sOut)
        Assert.Contains("rec   67  enuSignalsShort", sOut)
        Assert.Contains("CreateSignals: 0 signals", Run("CSystemRTSnapback", SnapBars(), "Range Size=9"))
    End Sub

    <Fact>
    Public Sub SnapbackDropsACrossWithinTwelveBarsOfAGap()
        ' Rec 40 opens 4 (over two ATRs) below the prior close: the cross on rec 47 goes, rec 67 stays.
        Dim sOut As String = Run("CSystemRTSnapback", SnapBars(40, -4))
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   67  enuSignalsShort", sOut)
    End Sub

    ''' <summary>
    ''' Records the pattern lines, which CMultiLines draws as one multi-polyline call.
    ''' </summary>
    Private Class CLineRecorder
        Inherits Global.Host.CPlotRecorder
        Public ReadOnly Lines As New List(Of String)
        Public Overrides Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As EldeLin.enuLineStyle, ByRef anLineWidth() As Short)
            For l As Integer = 0 To nNumLines - 1
                Lines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1}..{2} at {3:0.00}", anStyleIndex(l), afX(l, 0), afX(l, anNumPoints(l) - 1), afY(l, 0)))
            Next
        End Sub
    End Class

    <Fact>
    Public Sub SupportResistanceFindsTheBouncesAndTheBreakAndDrawsTheirLines()
        ' The host's bars and indicator library, as for the systems; the pattern's own defaults
        ' (all terms, breaks and reversals, all lines).
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(RangeBars(1.5))
        Dim oIndicators As New OSIndi.CIndicatorLib()
        Dim oPattern As New CPatternSupportResistance()
        Dim atData() As EldeLin.CPatternBase.TypePatternData = oPattern.FindAllPatterns(oDP, oIndicators)
        Dim asFound() As String = atData.Select(Function(t) String.Format("{0} {1}..{2} {3}", t.sPatternCode, t.nStartRec, t.nEndRec, t.nDirection)).ToArray()

        ' Support from the trough on rec 7 reverses up after each touch; resistance from the peak on
        ' rec 12 reverses down, then breaks up on rec 62.
        Assert.Equal(10, asFound.Length)
        Assert.Contains("SR 7..21 enuLong", asFound)
        Assert.Contains("RR 12..56 enuShort", asFound)
        Assert.Contains("RB 12..62 enuLong", asFound)
        Assert.Equal("Resistance Break (4)", oPattern.PatternDescription("M-RB-5-4"))

        ' Line 1 is "Breaks Up", line 0 "Breaks Down".
        Dim oPlot As New CLineRecorder()
        oPattern.PlotAllPatterns(oDP, oIndicators, oPlot)
        Assert.Contains("1 12..62 at 102.43", oPlot.Lines)
        Assert.Contains("0 12..56 at 102.43", oPlot.Lines)
    End Sub

End Class
