<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the library run as the host runs it (stubs/Host), on daily bars made here, one a
''' calendar day from 2020-01-01 to 2020-03-31 (recs 0..90; February starts on rec 31, March on 60):
''' closes 100 to Jan 25 and 105 from Jan 26, 120 to Feb 19 and 95 from Feb 20, 100 in March; each
''' bar one point either side of its close. On daily bars a session is a month, and its zone is
''' taken over the 20 EOD lookback days up to the month's first bar.
''' </summary>
Public Class MoneyZoneTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "BrisaNexTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim dDay As Date, nClose As Integer
        For i As Integer = 0 To 90
            dDay = New Date(2020, 1, 1).AddDays(i)
            nClose = If(dDay.Month = 1, If(dDay.Day >= 26, 105, 100), If(dDay.Month = 2, If(dDay.Day < 20, 120, 95), 100))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000", dDay, nClose, nClose + 1, nClose - 1))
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
    Public Sub ListShowsTheLibraryAndItsParameters()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+BrisaNex.CSystemsLib\s+ID 226, ""Money Zone Indicators""", sOut)
        Assert.Matches("""Money Zone"" \(MZ\)\s+Size = 1\s+Unit = 1\s+Lookback EOD \(days\) = 20\s+Lookback RT \(days\) = 1\s+Levels to Plot = 5", sOut)
        Assert.Matches("""Developing Money Zone"" \(DMZ\)", sOut)
    End Sub

    ''' <summary>
    ''' February's zone is January's value area (99..105, the 100 bars and the 105 bars of Jan 13-31);
    ''' March's runs from 94 (the 95 bars) to 120. On daily bars the session is the month (the day of
    ''' the month going down), not the hour going down, so each new month starts a new zone.
    ''' </summary>
    <Fact>
    Public Sub MoneyZoneStepsOnEachMonthOfDailyBars()
        Dim sOut As String = Run("CMoneyZone")
        Assert.Matches("2020-01-31  0\s+2020-02-01  105\s", sOut)
        Assert.Contains("2020-03-01  120", sOut)
        Assert.Contains("PlotPriceMultiPolyLine rec 30 at 105 to rec 59 at 105", sOut)
        Assert.Contains("PlotPriceMultiPolyLine rec 59 at 94 to rec 90 at 94", sOut)
    End Sub

    ''' <summary>
    ''' The value line is the session's point of control: the 99..101 levels in January, 94..96 (the
    ''' 95 bars) in February. Volume at price takes its max-volume level and draws the two complete
    ''' sessions' profiles, the heaviest level over half the next session.
    ''' </summary>
    <Fact>
    Public Sub ValueLineAndVolumeAtPriceMarkTheBusiestPrice()
        Dim sOut As String = Run("CValueLine")
        Assert.Matches("2020-02-01  101\s", sOut)
        Assert.Matches("2020-03-01  96\s", sOut)
        sOut = Run("CVolumeAtPrice")
        Assert.Matches("2020-02-01  99\s", sOut)
        Assert.Contains("PlotPriceLine rec 60 at 95 to rec 75 at 95", sOut)
        Assert.Contains("PlotPriceLine rec 31 at 100 to rec 45 at 100", sOut)
    End Sub

    ''' <summary>
    ''' With no lookback the developing figures cover the open month from its second bar: the point
    ''' of control of the 120 bars (119) through February; the value area 119..121, widening down
    ''' to 95 once the 95 bars are heavy enough (Feb 27).
    ''' </summary>
    <Fact>
    Public Sub DevelopingIndicatorsFollowTheOpenSession()
        Dim sOut As String = Run("CDevelopingVolumeAtPrice")
        Assert.Matches("2020-02-01  0\s+2020-02-02  119\s", sOut)
        Assert.Contains("2020-02-29  119", sOut)
        sOut = Run("CDevelopingMoneyZone")
        Assert.Matches("2020-02-26  121  119\s+2020-02-27  121  95\s", sOut)
    End Sub

    ''' <summary>
    ''' Breakout: long on Feb 1 (the close jumps over the new upper band 105 from a low under it),
    ''' short on Feb 20 (the close drops under the lower band 99). Reversal: short on Feb 20 (back
    ''' under the upper band), long on Mar 1 (back over the lower band, which steps down to 94 there).
    ''' </summary>
    <Fact>
    Public Sub SystemsTradeTheZone()
        Dim sOut As String = Run("CSystemMZBreakout")
        Assert.Matches("CreateSignals: 2 signals\s+2020-02-01  rec   31  enuSignalsLong\s+2020-02-20  rec   50  enuSignalsShort", sOut)
        sOut = Run("CSystemMZReversal")
        Assert.Matches("CreateSignals: 2 signals\s+2020-02-20  rec   50  enuSignalsShort\s+2020-03-01  rec   60  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' With Developing checked the systems trade the developing zone (lookback 20 days): the
    ''' breakout also takes the Jan 26 jump over January's developing upper band 101.
    ''' </summary>
    <Fact>
    Public Sub DevelopingBreakoutTradesTheOpenSessionsZone()
        Dim sOut As String = Run("CSystemMZBreakout", "Developing=1")
        Assert.Matches("CreateSignals: 3 signals\s+2020-01-26  rec   25  enuSignalsLong", sOut)
        Assert.Contains("PlotPriceIndicator recs 0..90", sOut)
    End Sub

End Class
