<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the Darvas Box library run as the host runs it (stubs/Host), on 27 bars made here:
''' a box 12/10.2 confirmed on rec 5 and broken upwards by the close of rec 7, a box 13/12.1
''' (rec 12) broken downwards on rec 13, a box 12.4/10.8 (rec 17) broken downwards on rec 22.
''' Expected values were worked out by hand from the box rules.
''' </summary>
Public Class DBoxTests

    Private Shared ReadOnly masBars() As String = {
        "12,10,11.5", "11.5,10.5,11", "11,10.2,10.6", "11.2,10.4,11", "11.4,10.5,11", "11.8,10.6,11.5",
        "12.8,11.6,12.5", "13,12,12.8", "12.9,12.2,12.5", "12.7,12.1,12.3", "12.6,12.3,12.4", "12.5,12.2,12.3",
        "12.4,11.5,11.8", "12,11,11.5", "11.8,10.8,11.2", "11.9,11,11.5", "12,11.1,11.6", "12.2,11.2,11.8",
        "12.3,11.3,12", "12.3,11.4,12.1", "12.2,11,11.2", "11.5,10.5,10.7", "10.6,10,10.2", "10.3,9.6,9.8",
        "10,9.4,9.6", "9.8,9.2,9.4"}

    ''' <summary>
    ''' Date,Open,High,Low,Close,Volume from 2021-03-01; each bar opens at its close. The first bar
    ''' is 10/9/9.5 (high/low/close), masBars the rest.
    ''' </summary>
    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSDBoxTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim asHLC() As String
        For i As Integer = 0 To masBars.Length
            asHLC = If(i = 0, {"10", "9", "9.5"}, masBars(i - 1).Split(","c))
            oLines.Add(String.Format("{0:yyyy-MM-dd},{3},{1},{2},{3},1000", New Date(2021, 3, 1).AddDays(i), asHLC(0), asHLC(1), asHLC(2)))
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
    Public Sub ClassicBreakoutSignalsOnTheCloseThatBreaksACompletedBox()
        Dim sOut As String = Run(0, "CDARSystem", "Warning Line Percent=20")
        Assert.Contains("CreateSignals: 3 signals" & vbLf & "  2021-03-08  rec    7  enuSignalsLong" & vbLf &
                        "  2021-03-14  rec   13  enuSignalsShort" & vbLf & "  2021-03-23  rec   22  enuSignalsShort" & vbLf, sOut)
        ' The first box from its top bar (rec 1) to the breakout, and its warning lines 20% inside.
        Assert.Contains("PlotPriceLine rec 1 at 12 to rec 7 at 12" & vbLf & "  PlotPriceLine rec 1 at 10.2 to rec 7 at 10.2", sOut)
        Assert.Contains("PlotPriceLine rec 1 at 11.64 to rec 7 at 11.64" & vbLf & "  PlotPriceLine rec 1 at 10.56 to rec 7 at 10.56", sOut)
    End Sub

    <Fact>
    Public Sub SupportResistanceSignalsWhenTheCloseCrossesTheBoxSeries()
        Dim sOut As String = Run(0, "CDSRSystem")
        Assert.Contains("rec    7  enuSignalsLong" & vbLf & "  2021-03-14  rec   13  enuSignalsShort" & vbLf, sOut)
        ' Lines start on the first confirmed box.
        Assert.Contains("PlotPriceIndicator recs 5..26" & vbLf & "    2021-03-06  12" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub SupportResistanceIndicatorPlotsTopsAndBottoms()
        Dim sOut As String = Run(0, "CDSRInd")
        Assert.Contains("GetEntryFilterData: returned False", sOut)
        Assert.Contains("2021-03-13  13" & vbLf, sOut)
        Assert.Contains("2021-03-13  12.1" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub ResistanceAndSupportFiltersSwapTopsAndBottoms()
        Assert.Contains("2021-03-13  12.1  13" & vbLf, Run(0, "CDSRIndResistance"))
        Assert.Contains("2021-03-13  13  12.1" & vbLf, Run(0, "CDSRIndSupport"))
    End Sub

    <Fact>
    Public Sub WarningLinePercentOver100IsRefused()
        Assert.Contains("parameters not valid: The warning line percentage must be a value from 0 to 100",
                        Run(2, "CDSRIndSupport", "Warning Line Percent=101"))
    End Sub

    <Fact>
    Public Sub ClassicStopExitsWhenTheCloseCrossesTheLastBoxBottom()
        Dim sOut As String = Run(0, "CDBStop")
        Assert.Contains("long  entry 2021-03-21 (rec 20) at 12.1: exit 2021-03-23 (rec 22) at level 10.8", sOut)
        Assert.Contains("short entry 2021-03-24 (rec 23) at 10.2: no exit up to the last bar, level 12.4", sOut)
    End Sub

    <Fact>
    Public Sub TrailingStopSitsTheOffsetInsideTheLastBrokenBox()
        ' Long: box 13/12.1 broken on rec 13, 50% gives 12.55; short: box 12.4/10.8 gives 11.6.
        Dim sOut As String = Run(0, "CDBTrailingStop")
        Assert.Contains("long  entry 2021-03-21 (rec 20) at 12.1: exit 2021-03-21 (rec 20) at level 12.55", sOut)
        Assert.Contains("short entry 2021-03-22 (rec 21) at 11.2: no exit up to the last bar, level 11.6", sOut)
    End Sub

    <Fact>
    Public Sub TrailingStopWithNoBrokenBoxYetLeavesTheShortOpen()
        ' Bars rising half a point a day complete no box, so no level is set for either side.
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSDBoxTests.up.csv")
        File.WriteAllLines(sPath, {"Date,Open,High,Low,Close,Volume"}.Concat(Enumerable.Range(0, 30).Select(Function(i) String.Format(Globalization.CultureInfo.InvariantCulture,
            "{0:yyyy-MM-dd},{1},{2},{3},{1},1000", New Date(2021, 3, 1).AddDays(i), 10 + i / 2, 10.3 + i / 2, 9.7 + i / 2))))
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, "CDBTrailingStop", sPath}))
        Finally
            Console.SetOut(oOld)
        End Try
        Assert.Contains("no exit either for the entries of recs 21..29, each the other way", oOut.ToString())
    End Sub

    <Fact>
    Public Sub CalculateParamTurnsADraggedStopLevelBackIntoTheParameter()
        ' Classic: box bottom 10.8 before rec 20, a stop at 10.5 is a cushion of 0.3. Trailing: box
        ' 13/12.1 broken on rec 13, a stop at 12.325 sits 25% of its height above the bottom.
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(MakeBars())
        Dim oStop As New CDBStop()
        Dim oTrailing As New CDBTrailingStop()
        oStop.CalculateParam(12.1, 10.5, oDP, Nothing, 20, 26, True)
        oTrailing.CalculateParam(12.1, 12.325, oDP, Nothing, 20, 20, True)
        Assert.Equal(0.3, oStop.ParameterValue(0), 4)
        Assert.Equal(25, oTrailing.ParameterValue(0), 3)
        Assert.True(oStop.ParamAdjustable(0))
        Assert.False(oStop.ParamAdjustable(1))
    End Sub

End Class
