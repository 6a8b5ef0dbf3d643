''' <summary>
''' COrders as the strategy engine and the reports use it: orders saved per symbol into the results
''' database, loaded back by strategy and time frame, and summarised per symbol, test period and side.
''' </summary>
Public Class OrdersTests

    ''' <summary>
    ''' AAA: long 50-55 (+10%, bars 10-20) and short 60-63 (-5%, bars 30-35) in the back test, long
    ''' 40-44 (+10%, bars 110-120) in the forward test; BBB: long 20-19 (-5%, bars 5-15).
    ''' </summary>
    Friend Shared Sub SaveTrend(ByVal oDB As ResultsDB)
        ' AAA's trades carry advisor ratings 3, 1 and 2. The third runs over bars 110-120, past
        ' the 100-bar back test in Settings, so it counts in the forward test.
        oDB.Save("Trend", "AAA", ResultsDB.Trade(True, 10, 50, 20, 55, 3), ResultsDB.Trade(False, 30, 60, 35, 63, 1), ResultsDB.Trade(True, 110, 40, 120, 44, 2))
        ' BBB has a single losing long with rating 2.
        oDB.Save("Trend", "BBB", ResultsDB.Trade(True, 5, 20, 15, 19, 2))
    End Sub

    ''' <summary>
    ''' Returns a COrders that is ready to query: it is built on the results database, initialised
    ''' for the strategy with the shared settings, and loaded with the daily orders.
    ''' </summary>
    Private Shared Function Load(ByVal oDB As ResultsDB, ByVal sStrategy As String) As COrders
        Dim oOrders As New COrders(oDB.Results)
        oOrders.Initialize(sStrategy, oDB.Settings, "")
        oOrders.LoadOrders(enuPeriodicity.enuPeriodDaily, 1)
        Return oOrders
    End Function

    <Fact>
    Public Sub SavedOrdersLoadBackWithTheirStatistics()
        Using oDB As New ResultsDB("AAA", "BBB")
            SaveTrend(oDB)
            Dim oOrders As COrders = Load(oDB, "Trend")

            ' There are 4 orders in all: AAA's 3 and BBB's 1, across both test periods.
            Assert.Equal(4, oOrders.NumOrders(enuTradeTypes.enuBoth))
            Assert.Equal({"AAA", "BBB"}, oOrders.GetSymbols(enuPeriodicity.enuPeriodDaily, 1))
            ' An empty symbol means every symbol. The back test holds AAA's long, AAA's short and
            ' BBB's long, while the forward-test trade is left out.
            Assert.Equal(3, oOrders.NumberofTrades("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth))
            Assert.Equal(2, oOrders.NumberofTrades("AAA", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth))
            Assert.Equal(1, oOrders.ProfitableTrades("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth))
            ' The back-test longs are AAA's +10% and BBB's -5%: one winner out of two, which is
            ' 50%.
            Assert.Equal(50.0F, oOrders.AverageHitRate("", enuTestPeriod.enuBackTest, enuTradeTypes.enuLongs))
            ' (10 + -5) / 2 = 2.5.
            Assert.Equal(2.5F, oOrders.AverageNetProfitPct("", enuTestPeriod.enuBackTest, enuTradeTypes.enuLongs))
            Assert.Equal(-5.0F, oOrders.AverageNetProfitPct("AAA", enuTestPeriod.enuBackTest, enuTradeTypes.enuShorts))
            Assert.Equal(10.0F, oOrders.AverageNetProfitPct("", enuTestPeriod.enuForwardTest, enuTradeTypes.enuBoth))
            ' The back-test trades last 10, 5 and 10 bars, so the average is 25 / 3 = 8.3333,
            ' compared to 4 decimals because the result is a Single.
            Assert.Equal(25 / 3.0F, oOrders.AverageTradeLength("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth), 4)
            Assert.Equal(10.0F, oOrders.HighestProfit("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth))
            Assert.Equal(-5.0F, oOrders.LowestLoss("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth))
            ' The two losing back-test trades, AAA's short and BBB's long, count as a run of 2.
            Assert.Equal(2, oOrders.ConsecutiveLosses("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth))
            ' 25 bars in trade over the two symbols' 100-bar back tests.
            Assert.Equal(12.5F, oOrders.PercentInTrade("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth))
            ' The COrders is disposed here, before the Using block disposes the helper, which
            ' resets the results database and deletes its folder.
            oOrders.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub OrdersOfASymbolOutsideTheFocusListAreNotLoaded()
        ' Only AAA is in the focus list. SaveTrend still stores BBB's trade, but loading returns
        ' only AAA's 3 orders.
        Using oDB As New ResultsDB("AAA")
            SaveTrend(oDB)
            Assert.Equal(3, Load(oDB, "Trend").NumOrders(enuTradeTypes.enuBoth))
        End Using
    End Sub

    <Fact>
    Public Sub DeletingASymbolsOrdersLeavesTheOthers()
        Using oDB As New ResultsDB("AAA", "BBB")
            SaveTrend(oDB)
            Dim oOrders As COrders = Load(oDB, "Trend")
            ' The deletion acts on the stored orders. LoadOrders runs again so the in-memory set
            ' reflects it, and only BBB's single order remains.
            oOrders.DeleteSymbolOrders("AAA", "US", enuSymbolType.enuSymbolTypeStock)
            oOrders.LoadOrders(enuPeriodicity.enuPeriodDaily, 1)
            Assert.Equal(1, oOrders.NumOrders(enuTradeTypes.enuBoth))
            Assert.Equal("BBB", oOrders.OrderData(0).sSymbol)
        End Using
    End Sub

    <Fact>
    Public Sub SavingASymbolAgainReplacesItsOrders()
        Using oDB As New ResultsDB("AAA", "BBB")
            SaveTrend(oDB)
            ' BBB is saved again with a short from 30 to 27. The total stays at 4, which shows
            ' that the new save replaced BBB's old order instead of adding to it.
            oDB.Save("Trend", "BBB", ResultsDB.Trade(False, 40, 30, 45, 27))
            Dim oOrders As COrders = Load(oDB, "Trend")
            Assert.Equal(4, oOrders.NumOrders(enuTradeTypes.enuBoth))
            ' A short from 30 covered at 27 gains 3 / 30 = 10%.
            Assert.Equal(10.0F, oOrders.AverageNetProfitPct("BBB", enuTestPeriod.enuBackTest, enuTradeTypes.enuShorts))
        End Using
    End Sub

    <Fact>
    Public Sub TheAdvisorFilterKeepsOrdersThatReachTheLevel()
        Using oDB As New ResultsDB("AAA", "BBB")
            SaveTrend(oDB)
            ' With the filter on at level 2, AAA's short (rating 1) is dropped. The forward-test
            ' trade is outside the back test. The rest come back grouped per symbol: AAA, then
            ' BBB.
            Dim aoData() As COrderData = Load(oDB, "Trend").FilterOrderData("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth, True, 2)
            Assert.Equal({"AAA", "BBB"}, aoData.Select(Function(o) o.sSymbol).ToArray())
            Assert.Equal({3, 2}, aoData.SelectMany(Function(o) o.aoOrders).Select(Function(o) o.nADV).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub TheDateFilterOutsideASimulationNeedsTheExitInRangeToo()
        Using oDB As New ResultsDB("AAA", "BBB")
            SaveTrend(oDB)
            Dim oOrders As COrders = Load(oDB, "Trend")
            ' dFrom is day 10 and dTo is day 32. AAA's long (days 10-20) and short (days 30-35)
            ' are entered in that range, while BBB's entry on day 5 is not. With the last argument
            ' True both entries count. With False, the short drops out because its exit on day 35
            ' falls after dTo.
            Dim dFrom As Date = New Date(2025, 1, 1).AddDays(10), dTo As Date = New Date(2025, 1, 1).AddDays(32)
            Assert.Equal(2, oOrders.NumberofTrades("", dFrom, dTo, enuTradeTypes.enuBoth, False, 0, True))
            Assert.Equal(1, oOrders.NumberofTrades("", dFrom, dTo, enuTradeTypes.enuBoth, False, 0, False))
        End Using
    End Sub

    <Fact>
    Public Sub ATradesMetricsComeFromItsTradePlan()
        ' A long from 50 to 55 whose extremes are 56 and 49; the plan is the two 100-share legs
        ' from ResultsDB.Trade.
        Dim oRecord As New COrderRecord With {.bLong = True, .fEntryValue = 50, .fExitValue = 55, .fHighestHigh = 56, .fLowestLow = 49}
        oRecord.aoOrderTradePlan = ResultsDB.Trade(True, 10, 50, 20, 55).aoOrderTradePlan
        oRecord.nNumOrderTradePlan = 2
        ' The 500 gained on 100 shares comes out per share: 5.
        Assert.Equal(500.0F / 100, oRecord.NetProfit(enuSymbolType.enuSymbolTypeStock, 1))
        ' 5 / 50 = 10%.
        Assert.Equal(10.0F, oRecord.PctNetProfit("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 1))
        ' Bars 10 to 20.
        Assert.Equal(10, oRecord.BarsInTrade())
        ' 10% over 10 bars, at 252 bars a year, is 10 x 252 / 10 = 252.
        Assert.Equal(252.0F, oRecord.APR(252, "AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 1))
        ' The drawdown below entry, (50 - 49) / 50, is 2%.
        Assert.Equal(2.0F, oRecord.WDD(), 4)
        ' The gain of 5 against the full range 56 - 49 = 7.
        Assert.Equal(5 / 7.0F * 100, oRecord.Efficiency(), 3)
        ' The high of 56 against the entry of 50 is (56 - 50) / 50 = 12%.
        Assert.Equal(12.0F, oRecord.UnrealizedGain(), 4)
    End Sub

    <Fact>
    Public Sub AShortPositionsHighestAndLowestValueComeFromItsBars()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "mivivio_bars_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Try
            Dim sBars As String = Path.Combine(sDir, "bars.csv")
            ' Trading days 2025-01-01, 01-02, 01-03, 01-06 and 01-07, which FromCsv reads as bars
            ' 0 to 4.
            File.WriteAllLines(sBars, {"Date,Open,High,Low,Close,Volume", "2025-01-01,60,61,59,60,100", "2025-01-02,60,62,59,60,100",
                                       "2025-01-03,59,60,57,58,100", "2025-01-06,57,58,55,56,100", "2025-01-07,56,57,54,55,100"})
            Dim oDP As Host.CBarsDP = Host.CBarsDP.FromCsv(sBars)
            ' Short 100 from bar 1 to bar 3: its value is -100 x the price, highest at the high of 58 on bar 3,
            ' lowest at the low of 59 on bar 1.
            Dim oOrder As COrderStrategy = ResultsDB.Trade(False, 1, 60, 3, 56)
            ' Over bars 1-3 the highs 62, 60 and 58 give values of -6200, -6000 and -5800. The
            ' maximum of these comes from the lowest high.
            Assert.Equal(-5800.0F, COrders.HighestHigh(oOrder, oDP))
            ' The lows 59, 57 and 55 give -5900, -5700 and -5500. The minimum comes from the
            ' highest low.
            Assert.Equal(-5900.0F, COrders.LowestLow(oOrder, oDP))
        Finally
            ' The folder is removed in Finally, so it is deleted even when an assertion fails.
            Directory.Delete(sDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub CommissionsComeOffTheNetProfitOnly()
        Dim aoPlan() As COrderTradePlan = ResultsDB.Trade(False, 10, 60, 20, 54).aoOrderTradePlan
        ' 10 on each leg, 20 in total.
        aoPlan(0).fCommissions = 10
        aoPlan(1).fCommissions = 10
        ' Short 100 at 60, covered at 54: 600 gross, 580 net, per share of the entry.
        Assert.Equal(6.0F, COrders.CalculateProfit(aoPlan, enuSymbolType.enuSymbolTypeStock, 1, False, True))
        ' With True they come off: 580 / 100 = 5.8, compared to 4 decimals.
        Assert.Equal(5.8F, COrders.CalculateProfit(aoPlan, enuSymbolType.enuSymbolTypeStock, 1, True, True), 4)
    End Sub

    <Fact>
    Public Sub DumpTradesWritesTheTradesEnteredInTheDates()
        Using oDB As New ResultsDB("AAA", "BBB")
            SaveTrend(oDB)
            ' The file is written inside the database folder, so it is deleted along with it.
            Dim sFile As String = Path.Combine(oDB.Dir, "trades.csv")
            Dim oOrders As New COrders(oDB.Results)
            ' The range covers days 10-40. AAA's entries on days 10 and 30 fall inside it; BBB's
            ' on day 5 and AAA's on day 110 do not.
            oOrders.DumpTrades("Trend", enuPeriodicity.enuPeriodDaily, 1, New Date(2025, 1, 1).AddDays(10), New Date(2025, 1, 1).AddDays(40), sFile, "")
            Dim asLines() As String = File.ReadAllLines(sFile)
            Assert.Equal("Symbol, Entry Date, Exit Date, Entry Price, Exit Price, Score", asLines(0))
            ' One header line and two trades.
            Assert.Equal(3, asLines.Length)
            Assert.StartsWith("AAA, ", asLines(1))
            ' After the entry and exit prices, the advisor rating is written as the Score.
            Assert.EndsWith(", 50, 55, 3", asLines(1))
            Assert.EndsWith(", 60, 63, 1", asLines(2))
        End Using
    End Sub

    <Fact>
    Public Sub DeletingAllOrdersDropsTheStrategysTable()
        Using oDB As New ResultsDB("AAA", "BBB")
            SaveTrend(oDB)
            Dim oOrders As COrders = Load(oDB, "Trend")
            oOrders.DeleteAllOrders()
            ' DAO keeps the TableDefs collection it has already read, so it is refreshed here
            ' before checking whether the table was dropped.
            oDB.Results.TableDefs.Refresh()
            Assert.False(DAOTableExists(oDB.Results, "Orders_Trend"))
        End Using
    End Sub

    <Fact>
    Public Sub CleanupDropsOrdersWhoseSymbolIsGone()
        Using oDB As New ResultsDB("AAA", "BBB")
            SaveTrend(oDB)
            ' Removing AAA from SymbolInfo directly leaves its 3 orders without a symbol.
            oDB.Results.Execute("DELETE FROM [SymbolInfo] WHERE [Symbol] = 'AAA'")
            Dim oOrders As COrders = Load(oDB, "Trend")
            oOrders.CleanupTable("")
            Dim rs As dao.Recordset = oDB.Results.OpenRecordset("SELECT [SymbolIndex] FROM [Orders_Trend]")
            Dim nRows As Integer
            Do While Not rs.EOF
                nRows += 1
                rs.MoveNext()
            Loop
            rs.Close()
            ' Only BBB's one order is left.
            Assert.Equal(1, nRows)
        End Using
    End Sub

End Class
