''' <summary>
''' What the host stand-in (stubs/Host) makes of the bars file and the files beside it: the time
''' column and the periodicity read from the bars, longer timeframes built from them, the trade
''' calendar, other symbols, a pair's second leg and symbol lists; and the classes it cannot create.
''' </summary>
Public Class HostDataTests

    Private Shared ReadOnly msFolder As String = Path.Combine(Path.GetTempPath(), "HostDataTests")

    Friend Shared Function WriteFile(ByVal sName As String, ByVal asLines As IEnumerable(Of String)) As String
        Directory.CreateDirectory(msFolder)
        Dim sPath As String = Path.Combine(msFolder, sName)
        File.WriteAllLines(sPath, asLines)
        Return sPath
    End Function

    ''' <summary>
    ''' 5-minute bars from 09:30 to 16:00 (79 a day) on Mon 2024-03-04, Tue 03-05 and Wed 03-06, with
    ''' a Time column: bar n closes at 100 + n / 10, its high half a point over, its low half under,
    ''' opens at the close before; volume 100.
    ''' </summary>
    Private Shared Function MinuteBars() As String
        Dim asLines As New List(Of String) From {"Date,Time,Open,High,Low,Close,Volume"}
        Dim n As Integer = 0
        For nDay As Integer = 0 To 2
            For nStep As Integer = 0 To 78
                Dim dBar As Date = New Date(2024, 3, 4 + nDay, 9, 30, 0).AddMinutes(5 * nStep)
                Dim fClose As Single = 100 + n / 10.0F
                asLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{0:HH:mm},{1},{2},{3},{4},100", dBar, fClose - 0.1F, fClose + 0.5F, fClose - 0.5F, fClose))
                n += 1
            Next
        Next
        Return WriteFile("MIN.csv", asLines)
    End Function

    ''' <summary>
    ''' Daily bars on the weekdays from Wed 2020-01-01: bar n closes at 100 + n, spans a point either
    ''' side; volume 1000 + n.
    ''' </summary>
    Friend Shared Function DailyLines(ByVal nBars As Integer, ByVal fStart As Single) As List(Of String)
        Dim asLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim dDay As New Date(2020, 1, 1)
        For n As Integer = 0 To nBars - 1
            Do While dDay.DayOfWeek = DayOfWeek.Saturday OrElse dDay.DayOfWeek = DayOfWeek.Sunday
                dDay = dDay.AddDays(1)
            Loop
            asLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},{4}", dDay, fStart + n, fStart + n + 1, fStart + n - 1, 1000 + n))
            dDay = dDay.AddDays(1)
        Next
        Return asLines
    End Function

    <Fact>
    Public Sub TimeColumnMakesMinuteBars()
        Dim oDP As Host.CBarsDP = Host.CBarsDP.FromCsv(MinuteBars())
        Assert.Equal(3 * 79, oDP.NumRec)
        Assert.Equal(enuPeriodicity.enuPeriodMinutes, oDP.Periodicity)
        Assert.Equal(5S, oDP.Compression)
        Assert.True(oDP.Period.TimeBased)
        Assert.Equal(New Date(2024, 3, 5, 9, 35, 0), oDP.Date(80))
        Assert.Contains("on MIN.csv: 237 bars 2024-03-04 09:30..2024-03-06 16:00",
                        TurtleTests.Host(0, "run", GetType(CSystemsLib).Assembly.Location, "CTurtleDualSMA", MinuteBars()))
    End Sub

    <Fact>
    Public Sub PeriodicityIsReadFromTheSteps()
        Dim asWeekly As New List(Of String) From {"Date,Open,High,Low,Close,Volume", "2020-01-06,1,2,0,1,5", "2020-01-13,1,2,0,1,5", "2020-01-21,1,2,0,1,5"}
        Dim asMonthly As New List(Of String) From {"2020-01-02,1,2,0,1,5", "2020-02-03,1,2,0,1,5", "2020-03-02,1,2,0,1,5"}
        Assert.Equal(enuPeriodicity.enuPeriodDaily, Host.CBarsDP.FromCsv(WriteFile("D.csv", DailyLines(5, 100))).Periodicity)
        Assert.Equal(enuPeriodicity.enuPeriodWeekly, Host.CBarsDP.FromCsv(WriteFile("W.csv", asWeekly)).Periodicity)
        Assert.Equal(enuPeriodicity.enuPeriodMonthly, Host.CBarsDP.FromCsv(WriteFile("M.csv", asMonthly)).Periodicity)
    End Sub

    ''' <summary>
    ''' Day 2 holds bars 79..157: open 107.8, high 115.7 + 0.5, low 107.9 - 0.5, close 115.7.
    ''' </summary>
    <Fact>
    Public Sub DailyBarsAreBuiltFromTheMinuteBars()
        Dim oDP As Host.CBarsDP = Host.CBarsDP.FromCsv(MinuteBars())
        Dim oDaily As CNSDPBase = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
        Assert.Equal(3, oDaily.NumRec)
        Assert.Equal(New Date(2024, 3, 5, 9, 30, 0), oDaily.Date(1))
        Assert.Equal(New Date(2024, 3, 5, 16, 0, 0), oDaily.CloseDate(1))
        Assert.Equal(107.8, oDaily.Open(1), 3)
        Assert.Equal(116.2, oDaily.High(1), 3)
        Assert.Equal(107.4, oDaily.Low(1), 3)
        Assert.Equal(115.7, oDaily.Close(1), 3)
        Assert.Equal(7900.0F, oDaily.Volume(1))
        ' 15-minute bars join three; a shorter timeframe than the file's cannot be built.
        Dim o15 As CNSDPBase = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodMinutes, 15)
        Assert.Equal(3 * 27, o15.NumRec)
        Assert.Equal(New Date(2024, 3, 4, 9, 45, 0), o15.Date(1))
        Assert.Null(oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodMinutes, 1))
        Assert.Throws(Of NotSupportedException)(Function() oDP.TradePeriod(enuPeriodicity.enuPeriodMinutes, 1))
    End Sub

    <Fact>
    Public Sub MinuteCalendarKnowsEachDaysSession()
        Dim oDP As Host.CBarsDP = Host.CBarsDP.FromCsv(MinuteBars())
        Dim oTP As INSTradePeriodPC = oDP.TradePeriod(enuPeriodicity.enuPeriodMinutes, 5)
        Assert.Equal(New Date(2024, 3, 5, 9, 30, 0), oTP.MakeOpenDate(New Date(2024, 3, 5, 10, 2, 0)))
        Assert.Equal(New Date(2024, 3, 5, 16, 0, 0), oTP.MakeCloseDate(New Date(2024, 3, 5, 10, 2, 0)))
        Assert.Equal(New Date(2024, 3, 5, 9, 30, 0), oTP.NextTradeDate(New Date(2024, 3, 4, 16, 0, 0)))
        Assert.Equal(New Date(2024, 3, 5, 10, 0, 0), oTP.MakeTradeDate(New Date(2024, 3, 5, 10, 2, 0)))
        ' After the last bar the usual session goes on, on the next weekday.
        Assert.Equal(New Date(2024, 3, 7, 9, 35, 0), oTP.DateBarsAfter(New Date(2024, 3, 6, 16, 0, 0), 2))
        ' The daily calendar of the same bars: a day starts at its first bar.
        Dim oDays As INSTradePeriodPC = oDP.TradePeriod(enuPeriodicity.enuPeriodDaily, 1)
        Assert.Equal(New Date(2024, 3, 5, 9, 30, 0), oDays.MakeTradeDate(New Date(2024, 3, 5, 13, 0, 0)))
        Assert.Equal(New Date(2024, 3, 4, 16, 0, 0), oDays.MakeCloseDate(oDays.PrevTradeDate(New Date(2024, 3, 5, 13, 0, 0))))
    End Sub

    ''' <summary>
    ''' 30 weekdays from Wed 2020-01-01: weeks start Jan 1, 6, 13, 20, 27 and Feb 3, 10; February's
    ''' first bar is rec 23 (Feb 3).
    ''' </summary>
    <Fact>
    Public Sub WeeksAndMonthsAreBuiltFromDailyBars()
        Dim oDP As Host.CBarsDP = Host.CBarsDP.FromCsv(WriteFile("D30.csv", DailyLines(30, 100)))
        Dim oWeekly As CNSDPBase = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodWeekly, 1)
        Assert.Equal(7, oWeekly.NumRec)
        Assert.Equal(New Date(2020, 1, 6), oWeekly.Date(1))
        Assert.Equal(103.0F, oWeekly.Open(1))
        Assert.Equal(107.0F, oWeekly.Close(1))
        Assert.Equal(102.0F, oWeekly.Low(1))
        Dim oMonths As INSTradePeriodPC = oDP.TradePeriod(enuPeriodicity.enuPeriodMonthly, 1)
        Assert.Equal(New Date(2020, 2, 3), oMonths.MakeTradeDate(New Date(2020, 2, 1)))
        Assert.Equal(New Date(2020, 2, 3), oMonths.MakeTradeDate(New Date(2020, 2, 11)))
        Assert.Equal(New Date(2020, 1, 31), oMonths.MakeCloseDate(New Date(2020, 1, 15)))
    End Sub

    <Fact>
    Public Sub OtherSymbolsAndThePairAreReadBesideTheBars()
        WriteFile("$REF.csv", DailyLines(10, 50))
        Dim sBars As String = WriteFile("LEG.csv", DailyLines(10, 100))
        WriteFile("LEG.pair.csv", DailyLines(10, 50))
        Dim oDP As Host.CBarsDP = Host.CBarsDP.FromCsv(sBars)
        Dim oRef As CNSDPBase = oDP.GetDPEx("$REF", "US", "", enuSymbolType.enuSymbolTypeIndex, enuPeriodicity.enuPeriodDaily, 1)
        Assert.Equal("$REF", oRef.Symbol)
        Assert.Equal(52.0F, oRef.Close(2))
        Assert.Null(oDP.GetDPEx("NOFILE", "US", "", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1))
        ' Leg 1 is the bars, leg 2 the pair file: the ratio of bar 2 is 102 / 52.
        Assert.True(oDP.IsPairTrader)
        Assert.Equal("LEG.pair", oDP.PairDP2.Symbol)
        Assert.Equal(102.0F / 52.0F, oDP.ArrPairRatio()(2), 5)
    End Sub

    <Fact>
    Public Sub SymbolListsAreFilesBesideTheBars()
        WriteFile("WATCH.txt", {"AAA", "bbb"})
        Dim oDP As Host.CBarsDP = Host.CBarsDP.FromCsv(WriteFile("D5.csv", DailyLines(5, 100)))
        Assert.True(oDP.GetDPMgr().InList("WATCH", "BBB", "", "", enuSymbolType.enuSymbolTypeStock))
        Assert.False(oDP.GetDPMgr().InList("WATCH", "CCC", "", "", enuSymbolType.enuSymbolTypeStock))
        Assert.False(oDP.GetDPMgr().InList("NOLIST", "AAA", "", "", enuSymbolType.enuSymbolTypeStock))
    End Sub

    <Fact>
    Public Sub ListSkipsClassesTheHostCannotCreate()
        Dim sOut As String = TurtleTests.Host(0, "list", GetType(HostDataTests).Assembly.Location)
        Assert.DoesNotContain("CIndicatorWithArgument", sOut)
    End Sub

End Class

''' <summary>
''' A plug-in class whose only constructor takes an argument: the host does not create such classes.
''' </summary>
Public Class CIndicatorWithArgument
    Inherits CShortTurtleInd

    Public Sub New(ByVal sName As String)
        MyBase.New()
    End Sub
End Class
