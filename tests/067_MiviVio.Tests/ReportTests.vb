''' <summary>
''' The performance reports' data sets, built from the orders stored in the results database: the
''' summary as it is logged for a strategy, the detail as handed to the statistics filter.
''' </summary>
Public Class ReportTests

    <Fact>
    Public Sub TheSummaryRowOfAStrategyIsLoggedFromItsStoredOrders()
        Using oDB As New ResultsDB("AAA", "BBB")
            OrdersTests.SaveTrend(oDB)
            Dim sLog As String = Path.Combine(oDB.Dir, "summary.csv")
            Dim oSummary As New CPerformanceSummary(oDB.Results)
            ' Initialize returns True because the strategy has stored orders. "Trend" is both the
            ' strategy list and the strategy in focus.
            Assert.True(oSummary.Initialize(enuScanList.enuScanListAll, ResultsDB.PROFILE, {"Trend"}, "Trend", enuPeriodicity.enuPeriodDaily, 1, oDB.Settings))

            ' The header is written first, so the file ends up with the header plus two rows.
            oSummary.LogStrategySummaryPerformanceHeader(sLog, False)
            oSummary.LogStrategySummaryPerformance(sLog, "Trend", enuTradeTypes.enuLongs, "longs")
            oSummary.LogStrategySummaryPerformance(sLog, "Trend", enuTradeTypes.enuBoth, "both")

            Dim asLines() As String = File.ReadAllLines(sLog)
            Assert.Equal(3, asLines.Length)
            ' Back test: 2 long trades, 1 winner, 50%, +5% summed over 2 symbols / 2, +2.5% a trade,
            ' 10 bars; forward test: 1 trade, +10%, 10 bars.
            Assert.Equal("""Long"",""2"",""1"",""50"",""2.5"",""2.5"",""10"",""1"",""1"",""100"",""10"",""10"",""10"",""longs""", asLines(1))
            ' The Both row shows 3 trades with 1 winner, which is 33.33334% as a Single. Per
            ' symbol, AAA's 10 - 5 and BBB's -5 sum to 0, and (10 - 5 - 5) / 3 = 0 a trade. The
            ' average length is 25 / 3.
            Assert.StartsWith("""Both"",""3"",""1"",""33.33334"",""0"",""0"",""8.333333"",""1"",""1"",""100""", asLines(2))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutOrdersThereIsNoSummary()
        Using oDB As New ResultsDB("AAA", "BBB")
            OrdersTests.SaveTrend(oDB)
            Dim oSummary As New CPerformanceSummary(oDB.Results)
            ' "Swing" has no stored orders, so Initialize fails.
            Assert.False(oSummary.Initialize(enuScanList.enuScanListAll, ResultsDB.PROFILE, {"Swing"}, "", enuPeriodicity.enuPeriodDaily, 1, oDB.Settings))
            Dim sLog As String = Path.Combine(oDB.Dir, "none.csv")
            ' An unknown strategy is logged as such.
            Assert.True(oSummary.Initialize(enuScanList.enuScanListAll, ResultsDB.PROFILE, {"Trend"}, "", enuPeriodicity.enuPeriodDaily, 1, oDB.Settings))
            ' The summary is initialised for "Trend" but asked for "Swing", which it was not
            ' given.
            oSummary.LogStrategySummaryPerformance(sLog, "Swing", enuTradeTypes.enuBoth, "")
            Assert.Equal("Strategy 'Swing' not found!", File.ReadAllText(sLog).Trim())
        End Using
    End Sub

    ''' <summary>
    ''' A strategy logged without a name is the record of all strategies together.
    ''' </summary>
    <Fact>
    Public Sub AStrategyLoggedWithoutANameIsAllStrategies()
        Using oDB As New ResultsDB("AAA", "BBB")
            OrdersTests.SaveTrend(oDB)
            ' These orders are stored under the strategy name "All Strategies", separately from
            ' Trend's.
            oDB.Save("All Strategies", "AAA", ResultsDB.Trade(True, 10, 50, 20, 55, 3))
            Dim sLog As String = Path.Combine(oDB.Dir, "all.csv")
            Dim oSummary As New CPerformanceSummary(oDB.Results)
            Assert.True(oSummary.Initialize(enuScanList.enuScanListAll, ResultsDB.PROFILE, {"Trend"}, "Trend", enuPeriodicity.enuPeriodDaily, 1, oDB.Settings))

            ' The empty name reads those combined orders: a single AAA long, not Trend's two
            ' longs.
            oSummary.LogStrategySummaryPerformance(sLog, "", enuTradeTypes.enuLongs, "all")

            ' Back test of the combined orders: 1 long trade, a winner, +10%, 10 bars.
            Assert.StartsWith("""Long"",""1"",""1"",""100"",""10"",""10"",""10"",", File.ReadAllText(sLog))
        End Using
    End Sub

    <Fact>
    Public Sub TheDetailDataOfAStrategyGoesToTheStatisticsFilter()
        Using oDB As New ResultsDB("AAA", "BBB")
            OrdersTests.SaveTrend(oDB)
            Dim oDetail As New CPerformanceDetail(oDB.Results)
            Assert.True(oDetail.Initialize(ResultsDB.PROFILE, "Trend", enuPeriodicity.enuPeriodDaily, 1, oDB.Settings))
            Dim oSFData As New CSFData()
            oDetail.GetReportData(oSFData)

            Dim colReport As SortedList = oSFData.GetReportData()
            ' Six groups: the back and forward tests, each split into both sides, longs and
            ' shorts, under keys such as "BT Both" and "FT Short".
            Assert.Equal(6, colReport.Count)
            Dim colBTBoth As SortedList = CType(colReport("BT Both"), SortedList)
            Assert.Equal(3, colBTBoth("NumberofTrades"))
            Assert.Equal(1, colBTBoth("NumProfitableTrades"))
            Assert.Equal(10.0F, colBTBoth("HighestProfit"))
            ' The worst back-test trades are the two -5% losers.
            Assert.Equal(-5.0F, colBTBoth("HighestLoss"))
            Assert.Equal(2, colBTBoth("ConsecutiveLosses"))
            ' 10 + 5 + 10 bars.
            Assert.Equal(25, colBTBoth("TotalTradeLength"))
            Dim colFTLongs As SortedList = CType(colReport("FT Longs"), SortedList)
            Assert.Equal(1, colFTLongs("NumberofTrades"))
            Assert.Equal(10.0F, colFTLongs("AvgNetProfitTrade"))
            ' The forward test holds only a long, so it has no shorts.
            Assert.Equal(0, CType(colReport("FT Short"), SortedList)("NumberofTrades"))
        End Using
    End Sub

    ''' <summary>
    ''' The reports' data sets (their schemas embedded in the reporting engine) built in a process that a .NET program
    ''' started: an application domain whose entry program is the host stand-in, which has loaded the reporting engine.
    ''' </summary>
    <Fact>
    Public Sub TheSummaryAndDetailAreBuiltWhenTheHostStartedTheProcess()
        ' The new domain reuses this domain's setup information, so it resolves the test's
        ' assemblies from the same place.
        Dim oDomain As AppDomain = AppDomain.CreateDomain("Host", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            ' What the host lists is not looked at.
            oDomain.DoCallBack(AddressOf Quiet)
            ' The host's entry point runs in the domain with "list" and the reporting library's
            ' path. It must return 0, and after it runs the host is the domain's entry assembly.
            Assert.Equal(0, oDomain.ExecuteAssembly(GetType(Host.Program).Assembly.Location, {"list", GetType(CPerformanceSummary).Assembly.Location}))
            ' Results cross back only through the domain's SetData values, since static state is
            ' separate in each domain.
            oDomain.DoCallBack(AddressOf BuildReports)
            Assert.Equal("Host", oDomain.GetData("entry"))
            Assert.Equal("""Long"",""2"",""1"",""50"",""2.5"",""2.5"",""10"",""1"",""1"",""100"",""10"",""10"",""10"",""longs""", oDomain.GetData("summary"))
            Assert.Equal(3, oDomain.GetData("detail trades"))
        Finally
            ' The domain is unloaded in Finally, so the host and the assemblies it loaded do not
            ' linger after a failure.
            AppDomain.Unload(oDomain)
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so the delegate passed to DoCallBack carries no test instance into the other domain.
    ''' </summary>
    Private Shared Sub Quiet()
        Console.SetOut(TextWriter.Null)
    End Sub

    Private Shared Sub BuildReports()
        ' Inside the new domain the entry assembly is whatever ExecuteAssembly ran.
        AppDomain.CurrentDomain.SetData("entry", Reflection.Assembly.GetEntryAssembly().GetName().Name)
        Using oDB As New ResultsDB("AAA", "BBB")
            OrdersTests.SaveTrend(oDB)
            Dim oSummary As New CPerformanceSummary(oDB.Results)
            ' If Initialize fails, "summary" stays unset, GetData returns Nothing, and the
            ' assertion in the test fails.
            If oSummary.Initialize(enuScanList.enuScanListAll, ResultsDB.PROFILE, {"Trend"}, "Trend", enuPeriodicity.enuPeriodDaily, 1, oDB.Settings) Then
                oSummary.LogStrategySummaryPerformance(Path.Combine(oDB.Dir, "summary.csv"), "Trend", enuTradeTypes.enuLongs, "longs")
                AppDomain.CurrentDomain.SetData("summary", File.ReadAllText(Path.Combine(oDB.Dir, "summary.csv")).Trim())
            End If
            Dim oDetail As New CPerformanceDetail(oDB.Results)
            If oDetail.Initialize(ResultsDB.PROFILE, "Trend", enuPeriodicity.enuPeriodDaily, 1, oDB.Settings) Then
                Dim oSFData As New CSFData()
                oDetail.GetReportData(oSFData)
                ' Only the count is stored, a boxed number that can be passed across domains.
                AppDomain.CurrentDomain.SetData("detail trades", CType(oSFData.GetReportData()("BT Both"), SortedList)("NumberofTrades"))
            End If
        End Using
    End Sub

End Class
