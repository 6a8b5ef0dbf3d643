<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Rhino Method Suite run as the host runs it (stubs/Host) on daily bars made here: up half a
''' point a bar from 100 to 204.5 (rec 209), then down a point a bar; every bar spans half a point
''' either side of its close. Expected records were worked out by hand.
''' </summary>
Public Class RhinoSuiteTests

    Private Shared Function Host(ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString().Replace(vbCr, "")
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSRhinoSuiteTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 239
            fClose = If(i < 210, 100 + 0.5F * i, 204.5F - (i - 209))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5F, fClose - 0.5F))
        Next
        File.WriteAllLines(sPath, oLines)
        Return Host({"run", GetType(CSystemsLib).Assembly.Location, sClass, sPath}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryAndItsPlugins()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSRhinoSuite.CSystemsLib\s+ID 296, ""Rhino Method Suite""", sOut)
        Assert.Matches("stop\s+OSRhinoSuite.CStopRhinoSScore\s+""RhinoSScore Stop"" \(RhinoSScore Stop\)\s+Strong = 0", sOut)
    End Sub

    <Fact>
    Public Sub HullAverageTrailsALinearRiseByAThirdOfItsStepFromItsFirstFullValue()
        ' Period 20 on a 0.5 step: 2 * WMA10 - WMA20 leads by 1/6, WMA4 of that lags by 1/2.
        Dim sOut As String = Run("CRhinoHMA")
        Assert.Contains("PlotPriceIndicatorWithColors recs 22..239" & vbLf & "    2020-01-23  110.6667", sOut)
    End Sub

    <Fact>
    Public Sub HmaSystemSignalsWhereTheHullColourTurns()
        ' Up after two rising closes from rec 20; down two falling closes after the top (rec 209).
        Dim sOut As String = Run("CSystemRhinoHMA")
        Assert.Contains("CreateSignals: 2 signals" & vbLf & "  2020-01-22  rec   21  enuSignalsLong" & vbLf & "  2020-07-30  rec  211  enuSignalsShort", sOut)
    End Sub

    <Fact>
    Public Sub SummaryVotesBuyOnTheRiseAndSellAfterTheTurn()
        ' Williams %R (-100..0) votes buy above -20 on the rise and sell under -80 soon after the
        ' top (rec 209).
        Dim sOut As String = Run("CRhinoSummary")
        Assert.Contains("2020-07-31  1" & vbLf, sOut)
        Assert.Contains("2020-08-01  0.5" & vbLf, sOut)
        Assert.Contains("2020-08-02  -1" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub SScoreStopExitsALongWhenTheScoreTurnsNegative()
        Dim sOut As String = Run("CStopRhinoSScore")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 110: exit 2020-08-02 (rec 214)", sOut)
        Assert.Contains("short entry 2020-08-03 (rec 215) at 198.5: no exit up to the last bar", sOut)
    End Sub

End Class
