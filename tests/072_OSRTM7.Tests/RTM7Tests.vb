<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The RTM7 library run as the host runs it (stubs/Host), on bars made here: 120 bars trending 1 a
''' bar, five bars of 5 against the trend (RSI(6) 50, 31, 22, 16, 12 on the way down), then 1 a bar
''' with the trend again; each bar spans its open (the prior close) and close, half a point beyond.
''' The turn bar (rec 125) reaches 2 points further, so its close is off its extreme.
''' </summary>
Public Class RTM7Tests

    Private Shared Function MakeBars(ByVal bUp As Boolean) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSRTM7Tests." & bUp & ".csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim nSign As Integer = If(bUp, 1, -1)
        Dim fClose As Single = If(bUp, 100, 300)
        Dim fOpen As Single = fClose
        For i As Integer = 0 To 145
            If i > 0 Then fClose += nSign * If(i >= 120 AndAlso i < 125, -5, 1)
            Dim fHigh As Single = Math.Max(fOpen, fClose) + 0.5F + If(bUp AndAlso i = 125, 2, 0)
            Dim fLow As Single = Math.Min(fOpen, fClose) - 0.5F - If(Not bUp AndAlso i = 125, 2, 0)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{4},1000",
                                     New Date(2020, 1, 1).AddDays(i), fOpen, fHigh, fLow, fClose))
            fOpen = fClose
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

    Private Shared Function Run(ByVal sClass As String, ByVal bUp As Boolean) As String
        Return Host("run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars(bUp))
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryAndItsPlugins()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSRTM7.CSystemsLib\s+ID 242, ""RTM7""", sOut)
        Assert.Matches("system\s+OSRTM7.CSystemRTM7\s+""RTM7"" \(RTM7\)", sOut)
        Assert.Matches("stop\s+OSRTM7.CStopRTM7\s+""RTM7 Stop""", sOut)
    End Sub

    ''' <summary>
    ''' RSI crosses under 15 on rec 124 and turns up on rec 125; the low is far under the 5-bar high
    ''' less ATR(14), TII is 100, no gap, and the close (195) is under the high (197.5) less a quarter
    ''' of ATR(2). Nothing else is signalled.
    ''' </summary>
    <Fact>
    Public Sub LongWhereRsiTurnsUpFromUnder15InAnUptrend()
        Dim sOut As String = Run("CSystemRTM7", True)
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec  125  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub ShortWhereRsiTurnsDownFromOver85InADowntrend()
        Dim sOut As String = Run("CSystemRTM7", False)
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec  125  enuSignalsShort", sOut)
    End Sub

    ''' <summary>
    ''' Exits at the first close over (long) or under (short) its 5-bar average: the long entered on
    ''' rec 20 of the uptrend exits at once, the short after it on the first drop (rec 120), the next
    ''' long on rec 127 (197 over the average 196.2).
    ''' </summary>
    <Fact>
    Public Sub StopExitsWhereTheCloseCrossesItsFiveBarAverage()
        Dim sOut As String = Run("CStopRTM7", True)
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 120: exit 2020-01-21 (rec 20) at level 0 [enuStopMovAvgXOver]", sOut)
        Assert.Contains("short entry 2020-01-22 (rec 21) at 121: exit 2020-04-30 (rec 120)", sOut)
        Assert.Contains("long  entry 2020-05-01 (rec 121) at 209: exit 2020-05-07 (rec 127)", sOut)
    End Sub

    <Fact>
    Public Sub WarmupCoversTheTrendIntensityHistory()
        Assert.Equal(96, New CSystemRTM7().WarmupPeriod(Nothing))
    End Sub

End Class
