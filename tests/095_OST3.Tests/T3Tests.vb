<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The T3 library run as the host runs it (stubs/Host), on bars made here: closes up 1 a bar from
''' 100 to 120 (rec 20), down 1 a bar to 105 (rec 35), up 1 a bar to 130 (rec 60); each bar spans
''' half a point either side of its close. RSI(2) on the fall: 50, 25, 12.5, 6.25... from rec 21; on
''' the rise again 50, 75, 87.5, 93.75 from rec 36.
''' </summary>
Public Class T3Tests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OST3Tests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 60
            fClose = If(i <= 20, 100 + i, If(i <= 35, 140 - i, 70 + i))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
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
    Public Sub ListShowsTheThreeSystemsAndStops()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OST3.CSystemsLib\s+ID 228, ""T3""", sOut)
        Assert.Matches("system\s+OST3.CSystemT3S3\s+""T3 S3"" \(T3S3\)", sOut)
        Assert.Matches("stop\s+OST3.CStopT3S2\s+""T3 S2-Stop"" \(T3 S2-Stop\)\s+Periods = 2\s+Offset = 30", sOut)
    End Sub

    ''' <summary>
    ''' RSI(5) is under 10 from the 11th falling bar (rec 31) to the low; the rising bars at the
    ''' start, where RSI(5) has no value yet, give nothing.
    ''' </summary>
    <Fact>
    Public Sub S1SignalsOnEveryBarWithRsi5Under10()
        Dim sOut As String = Run("CSystemT3S1")
        Assert.Contains("CreateSignals: 5 signals", sOut)
        Assert.Contains("rec   31  enuSignalsLong", sOut)
        Assert.Contains("rec   35  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' 50, 25, 12.5, 6.25: three falls from under 60 and a cross under 10 on rec 24, once.
    ''' </summary>
    <Fact>
    Public Sub S2SignalsWhereRsi2FallsThreeTimesAndCrossesUnder10()
        Dim sOut As String = Run("CSystemT3S2")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   24  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' The sum of the last two RSI(2) values is 18.75 on rec 24 and 9.375 on rec 25, and the close
    ''' stays under its EMA(5) to the low.
    ''' </summary>
    <Fact>
    Public Sub S3SignalsWhileTheRsiSumIsUnder15UnderTheEma()
        Dim sOut As String = Run("CSystemT3S3")
        Assert.Contains("CreateSignals: 11 signals", sOut)
        Assert.Contains("rec   25  enuSignalsLong", sOut)
        Assert.Contains("rec   35  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' Long at 120 is over its average 118 at once; short at 119 exits on rec 22 (118 under 118.8);
    ''' long at 117 on rec 37 (107 over 106.2).
    ''' </summary>
    <Fact>
    Public Sub S1StopExitsWhereTheCloseCrossesItsFiveBarAverage()
        Dim sOut As String = Run("CStopT3S1")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 120: exit 2020-01-21 (rec 20) at level 0 [enuStopMovAvgXOver]", sOut)
        Assert.Contains("short entry 2020-01-22 (rec 21) at 119: exit 2020-01-23 (rec 22)", sOut)
        Assert.Contains("long  entry 2020-01-24 (rec 23) at 117: exit 2020-02-07 (rec 37)", sOut)
    End Sub

    ''' <summary>
    ''' Offset 10: the long from rec 23 waits for RSI(2) over 90 (93.75 on rec 39), the short from
    ''' rec 21 for RSI(2) under 10 (6.25 on rec 24).
    ''' </summary>
    <Fact>
    Public Sub S2StopExitsOutsideTheOffsetBand()
        Dim sOut As String = Run("CStopT3S2", "Offset=10")
        Assert.Contains("short entry 2020-01-22 (rec 21) at 119: exit 2020-01-25 (rec 24) at level 0 [enuStopUserDefined]", sOut)
        Assert.Contains("long  entry 2020-01-26 (rec 25) at 115: exit 2020-02-09 (rec 39)", sOut)
    End Sub

    ''' <summary>
    ''' A long exits on RSI(2) over 65, a short under 35: the short from rec 21 on rec 22 (25), and
    ''' the short from rec 38, on the rise, never.
    ''' </summary>
    <Fact>
    Public Sub S3StopExitsALongOver65AndAShortUnder35()
        Dim sOut As String = Run("CStopT3S3")
        Assert.Contains("short entry 2020-01-22 (rec 21) at 119: exit 2020-01-23 (rec 22) at level 0 [enuStopUserDefined]", sOut)
        Assert.Contains("long  entry 2020-01-24 (rec 23) at 117: exit 2020-02-07 (rec 37)", sOut)
        Assert.Contains("short entry 2020-02-08 (rec 38) at 108: no exit up to the last bar", sOut)
    End Sub

End Class
