<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The RS1 library run as the host runs it (stubs/Host), on bars made here in a file named
''' "rs1.csv" (so "rs1" is also a reference symbol the host can load): closes 100 up 1 a bar to 219
''' (rec 119), then down 1.5 a bar to 100 (rec 199); highs and lows half a point either side.
''' </summary>
Public Class RS1Tests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "rs1.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 199
            fClose = If(i < 120, 100 + i, 219 - (i - 119) * 1.5F)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function HostRun(ByVal nExpected As Integer, ByVal sClass As String, ByVal ParamArray asParams() As String) As String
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

    ''' <summary>
    ''' TII(60, 30) has its first value on rec 90, so the first bar checked is 91 (nothing during the
    ''' warm-up); on the steady rise it is 100, giving the cover-short exit, and on the fall it drops
    ''' under 20, giving shorts.
    ''' </summary>
    <Fact>
    Public Sub SystemCoversAboveEightyAndShortsUnderTwenty()
        Dim sOut As String = HostRun(0, "CRS1System")
        Assert.Contains("CreateSignals: 89 signals" & vbLf & "  2020-04-01  rec   91  enuSignalsExit" & vbLf, sOut)
        Assert.Contains("rec  132  enuSignalsExit" & vbLf & "  2020-06-02  rec  153  enuSignalsShort", sOut)
    End Sub

    ''' <summary>
    ''' Against itself as the reference symbol the relative strength settles at 1.
    ''' </summary>
    <Fact>
    Public Sub SmoothStrengthOfASymbolAgainstItselfIsOne()
        Dim sOut As String = HostRun(0, "CRS1SmoothStrength", "Reference Symbol=rs1")
        Assert.Contains("GetEntryFilterData: one array for long and short", sOut)
        Assert.Contains("2020-07-18  1" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub SmoothStrengthWithoutTheReferenceSymbolGivesNothing()
        Assert.Contains("GetEntryFilterData: returned False", HostRun(0, "CRS1SmoothStrength"))
    End Sub

    <Fact>
    Public Sub SmoothStrengthRefusesNoSmoothing()
        Assert.Contains("Smoothing Period must be positive.", HostRun(2, "CRS1SmoothStrength", "Smoothing Periods=0"))
    End Sub

    ''' <summary>
    ''' Long from rec 20: the close is above its 5-bar EMA at once, so the target is taken on the
    ''' entry bar; the short that follows runs until the close falls under the EMA (rec 121).
    ''' </summary>
    <Fact>
    Public Sub ProfitTargetStopExitsWhenTheCloseCrossesTheAverage()
        Dim sOut As String = HostRun(0, "CRS1ProfitTargetStop")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 120: exit 2020-01-21 (rec 20) at level 0 [enuStopUserDefined]", sOut)
        Assert.Contains("short entry 2020-01-22 (rec 21) at 121: exit 2020-05-01 (rec 121) at level 0 [enuStopUserDefined]", sOut)
    End Sub

    ''' <summary>
    ''' The average is the 5-bar EMA of the closes (seeded at the first close): on bars rising 1 a
    ''' bar to 125 (rec 25), flat to rec 28, then 124.5 and down 1 a bar from 124 (rec 30), the
    ''' short from rec 21 holds on rec 29 (124.5 over the EMA's 124.4383; the 5-bar simple average is
    ''' 124.9) and exits on rec 30 (124 under 124.2922).
    ''' </summary>
    <Fact>
    Public Sub ProfitTargetStopFollowsTheExponentialAverage()
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "rs1ema.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 39
            fClose = If(i <= 25, 100 + i, If(i <= 28, 125, If(i = 29, 124.5F, 124 - (i - 30))))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, "CRS1ProfitTargetStop", sPath}))
        Finally
            Console.SetOut(oOld)
        End Try
        Assert.Contains("short entry 2020-01-22 (rec 21) at 121: exit 2020-01-31 (rec 30) at level 0 [enuStopUserDefined]", oOut.ToString())
    End Sub

    ''' <summary>
    ''' While TII is above 80 on the rise a hit re-arms the stop instead of exiting; the trade ends
    ''' on the fall, once the trailing stop is crossed.
    ''' </summary>
    <Fact>
    Public Sub IntelligentStopHoldsThroughTheTrendAndExitsOnTheFall()
        Dim sOut As String = HostRun(0, "CRS1IntelligentStop")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 120: exit 2020-05-06 (rec 126) at level 0 [enuStopUserDefined]", sOut)
    End Sub

End Class
