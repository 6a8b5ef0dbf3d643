''' <summary>
''' The broker model's jobs on orders, fills and prices made here: place, modify and cancel orders,
''' fills into positions and P/L, commissions, notifications, and the condition lookup over DAO.
''' Each goes through the interfaces the host holds the objects by.
''' </summary>
Public Class BrokerTests

    ''' <summary>
    ''' Every order, position, account and notification here uses this name, so lookups by account
    ''' find them.
    ''' </summary>
    Private Const ACCOUNT As String = "Paper 1"
    ''' <summary>
    ''' Subscriptions and translations are keyed by this broker name; "Other broker" serves as a key
    ''' nothing was registered under.
    ''' </summary>
    Private Const BROKER As String = "Paper"

    ''' <summary>
    ''' Builds an unfilled limit day order for a US NASDAQ stock and returns it through IOrder, as
    ''' the host holds it. The date is fixed so results do not depend on the clock.
    ''' </summary>
    Private Shared Function NewOrder(ByVal sNumber As String, ByVal sSymbol As String, ByVal nAction As IOrder.enuOrderAction,
                                     ByVal fQuantity As Single, ByVal dLimit As Double) As IOrder
        Dim oOrder As IOrder = New COrder
        With oOrder
            .AccountName = ACCOUNT
            .Symbol = sSymbol
            .Country = "US"
            .Exchange = "NASDAQ"
            .SymbolType = enuSymbolType.enuSymbolTypeStock
            .OrderNumber = sNumber
            .OrderAction = nAction
            .OrderType = IOrder.enuOrderType.enuLimit
            .TimeInForce = IOrder.enuTimeInForce.enuDay
            .Quantity = fQuantity
            ' Remaining starts equal to Quantity, which Fill's arithmetic relies on.
            .QuantityRemaining = fQuantity
            .LimitPrice = dLimit
            .OrderDate = #3/2/2026 9:30:00 AM#
        End With
        Return oOrder
    End Function

#Region "Jobs"

    ''' <summary>
    ''' One order goes through its life: support check, live in the open collection, then replaced
    ''' by an edited copy under the same number. A second order moves from the open orders to the
    ''' history once canceled.
    ''' </summary>
    <Fact>
    Public Sub PlaceModifyAndCancelOrders()
        Dim oSupport As IOrderSupport = New COrderSupport
        Dim oOpen As IOrderCollection = New COrderCollection
        Dim oHistory As IOrderHistoryList = New COrderHistoryList

        ' Only stock limit orders are registered, with Buy and Sell, the SMART route and Day or
        ' GTC.
        oSupport.AddOrderTypeSupport(enuSymbolType.enuSymbolTypeStock, IOrder.enuOrderType.enuLimit,
                                     {IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSell}, {"SMART"},
                                     {IOrder.enuTimeInForce.enuDay, IOrder.enuTimeInForce.enuGTC}, False)

        ' Place: the broker allows a limit buy for the day on stocks.
        Dim oBuy As IOrder = NewOrder("1001", "MSFT", IOrder.enuOrderAction.enuBuy, 100, 410.5)
        Assert.True(oSupport.IsOrderTypeSupported(oBuy.SymbolType, oBuy.OrderType))
        Assert.True(oSupport.IsOrderActionSupported(oBuy.SymbolType, oBuy.OrderType, oBuy.OrderAction))
        Assert.True(oSupport.IsOrderTIFSupported(oBuy.SymbolType, oBuy.OrderType, oBuy.TimeInForce))
        ' Sell short is not in the registered action list, so it is refused for the same symbol
        ' type and order type.
        Assert.False(oSupport.IsOrderActionSupported(oBuy.SymbolType, oBuy.OrderType, IOrder.enuOrderAction.enuSellShort))
        oBuy.OrderEvent = IOrder.enuOrderEvent.enuOrderLive
        ' The open collection is keyed by order number, and the replacement below relies on that
        ' key.
        oOpen.AddOrder(oBuy.OrderNumber, oBuy)
        oOpen.AddOrder("1002", NewOrder("1002", "AAPL", IOrder.enuOrderAction.enuBuy, 50, 180))

        ' Modify: a copy with the new price and size replaces the live order under its number.
        Dim oReplace As IOrder = oOpen("1001").Clone()
        oReplace.LimitPrice = 409.25
        oReplace.Quantity = 150
        oReplace.OrderBeingReplaced = oBuy
        oReplace.OrderEvent = IOrder.enuOrderEvent.enuOrderReplacePlaced
        ' Assigning through the indexer swaps the entry under 1001 and leaves the count at two.
        oOpen("1001") = oReplace

        Assert.Equal(2, oOpen.NumOrders)
        Assert.Equal(409.25, oOpen("1001").LimitPrice)
        Assert.Equal(150.0F, oOpen("1001").Quantity)
        ' The original keeps 410.5, so changing the clone did not touch it.
        Assert.Equal(410.5, oOpen("1001").OrderBeingReplaced.LimitPrice)
        ' OrdersBySymbol filters by account, symbol, country, exchange and type, and only the MSFT
        ' order matches all five.
        Assert.Equal("MSFT", oOpen.OrdersBySymbol(ACCOUNT, "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock).Single().Symbol)

        ' Cancel: the order leaves the open orders for the history.
        Dim oCanceled As IOrder = oOpen("1002")
        oCanceled.OrderEvent = IOrder.enuOrderEvent.enuOrderCanceled
        ' Removing from the open orders and adding to the history are separate steps; the history
        ' then finds the order both by number and by account.
        oOpen.RemoveOrder("1002")
        oHistory.AddOrder(oCanceled)

        Assert.Equal(1, oOpen.NumOrders)
        Assert.False(oOpen.ContainsOrder("1002"))
        Assert.Equal(IOrder.enuOrderEvent.enuOrderCanceled, oHistory.GetOrderByNumber("1002").OrderEvent)
        Assert.Equal(180.0, oHistory.OrdersByAccount(ACCOUNT).Single().LimitPrice)
    End Sub

    ''' <summary>
    ''' A buy fills in two parts and is then sold, with P/L checked after each stage.
    ''' </summary>
    <Fact>
    Public Sub FillsGoIntoThePositionAndItsPL()
        Dim oPositions As IPositionCollection = New CPositionCollection
        Dim oManager As IPositionManager = New CPositionManager
        Dim oPosition As IPosition = New CPosition
        Dim oOrder As IOrder = NewOrder("2001", "MSFT", IOrder.enuOrderAction.enuBuy, 200, 100)

        ' The manager's account, symbol and type match the position's.
        oManager.ID = "M1" : oManager.AccountName = ACCOUNT : oManager.Symbol = "MSFT" : oManager.Country = "US"
        oManager.Exchange = "NASDAQ" : oManager.SymbolType = enuSymbolType.enuSymbolTypeStock
        oPosition.AccountName = ACCOUNT : oPosition.Symbol = "MSFT" : oPosition.SymbolType = enuSymbolType.enuSymbolTypeStock
        ' The position sits in its manager and the manager in the collection, so NumActive sees
        ' the position's size.
        oManager.AddPosition(oPosition)
        oPositions.AddPosition(oManager)

        ' Two partial fills of the buy at 100 and 101, then a sell of everything at 104; each
        ' transaction carries the position's size after it.
        Fill(oOrder, oPosition, 100, 100.0, #3/2/2026 10:00:00 AM#, 100)
        Fill(oOrder, oPosition, 100, 101.0, #3/2/2026 10:05:00 AM#, 200)
        ' Remaining is 200 - 200 = 0 after the second fill.
        Assert.Equal(0.0F, oOrder.QuantityRemaining)
        Assert.Equal(200.0F, oOrder.QuantityFilled)
        ' The position holds 200 shares, so the account has one active position.
        Assert.Equal(1, oPositions.NumActive(ACCOUNT))

        CPositionUtils.UpdatePositionPL(oPosition, 103.0)
        Assert.Equal(100.0, oPosition.RealizedPL)      ' 100 shares from 100 to 101
        Assert.Equal(400.0, oPosition.CurrentPL)       ' 200 shares from 101 to 103
        ' Value at 103 is 200 x 103 = 20600.
        Assert.Equal(20600.0, CType(oPosition, CPosition).TotalValue(103.0))

        Dim oSell As IOrder = NewOrder("2002", "MSFT", IOrder.enuOrderAction.enuSell, 200, 104)
        ' The sell's transaction records a size of 0 after it.
        Fill(oSell, oPosition, 200, 104.0, #3/3/2026 10:00:00 AM#, 0)
        CPositionUtils.UpdatePositionPL(oPosition, 104.0)
        Assert.Equal(700.0, oPosition.RealizedPL)      ' 100 + 200 x (104 - 101)
        Assert.Equal(0.0, oPosition.CurrentPL)
        ' Two buys and one sell make three transactions.
        Assert.Equal(3, oPosition.NumTransactions)
        ' With size 0, the position no longer counts as active.
        Assert.Equal(0, oPositions.NumActive(ACCOUNT))
    End Sub

    ''' <summary>
    ''' What the host does on an execution report: the order takes the fill, the position a
    ''' transaction.
    ''' </summary>
    Private Shared Sub Fill(ByVal oOrder As IOrder, ByVal oPosition As IPosition, ByVal fQuantity As Single, ByVal dPrice As Double,
                            ByVal dDate As Date, ByVal fPositionSize As Single)
        ' QuantityFilledLast is this fill alone; QuantityFilled is the running total.
        oOrder.QuantityFilledLast = fQuantity
        oOrder.QuantityFilled += fQuantity
        ' Remaining comes from the running total: 200 - 100 = 100 after the first buy fill.
        oOrder.QuantityRemaining = oOrder.Quantity - oOrder.QuantityFilled
        oOrder.ExecutionPrice = dPrice
        oOrder.ExecutionDate = dDate
        oOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted
        ' The transaction gets the size after the fill, the price and the trade value, for example
        ' 100 x 100 = 10000 on the first fill.
        oPosition.AddTransaction(oOrder.OrderNumber, dDate, oOrder.OrderAction, oOrder.OrderType, False, fPositionSize, dPrice, 0, 0, fQuantity * dPrice)
        ' The aggregate and closeable sizes follow the transaction, so selling everything leaves
        ' 0.
        oPosition.AggregateQuantity = fPositionSize
        oPosition.CloseableQuantity = fPositionSize
    End Sub

    <Fact>
    Public Sub CommissionsPerSymbolType()
        Dim oAccount As IAccount = New CAccount
        ' Commissions is reached through the account, and the settings made through this reference
        ' are the ones CalculateCommissions uses below.
        Dim oCommissions As ICommissions = oAccount.Commissions
        With oCommissions
            .CommissionTypeStocks = enuCalculationMethod.enuCalculationMethodNet
            .CommissionReferenceStocks = enuCommissionReference.enuShareContract
            .CommissionStocks = 0.01
            .IncrementalCommissionEnabled = True
            .IncrementalCommissionLimit = 500
            .IncrementalCommissionType = enuCalculationMethod.enuCalculationMethodNet
            .IncrementalCommission = 0.005
            .MinCommissionEnabled = True
            .MinCommission = 1.0
            .CommissionOptionsPerContract = 0.65
            .CommissionOptionsPerTrade = 1.0
            .CommissionTypeFutures = enuCalculationMethod.enuCalculationMethodNet
            .CommissionReferenceFutures = enuCommissionReference.enuShareContract
            .CommissionFutures = 2.25
        End With

        ' 800 shares: the first 500 at 0.01 make 5.00, and the 300 beyond
        ' IncrementalCommissionLimit at 0.005 make 1.50, so 6.50 in all.
        Assert.Equal(6.5, oCommissions.CalculateCommissions(Nothing, enuSymbolType.enuSymbolTypeStock, 800, 40, True), 6)
        ' 50 shares at 0.01 make 0.50, which is below MinCommission, so 1.00 is charged.
        Assert.Equal(1.0, oCommissions.CalculateCommissions(Nothing, enuSymbolType.enuSymbolTypeStock, -50, 40, False), 6)
        ' Options: 3 contracts at 0.65 make 1.95, plus 1.00 per trade gives 2.95.
        Assert.Equal(2.95, oCommissions.CalculateCommissions(Nothing, enuSymbolType.enuSymbolTypeOption, 3, 2.4, True), 6)
        ' Futures: 4 contracts at 2.25 make 9.00, and the short sign does not make it negative.
        Assert.Equal(9.0, oCommissions.CalculateCommissions(Nothing, enuSymbolType.enuSymbolTypeFuture, -4, 5100, True), 6)

        Dim oForex As New OSUtility.CProfitData
        oForex.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter
        ' The spread is in pips: 2 x 0.0001 = 0.0002 per unit.
        oForex.Spread = 2 : oForex.Pip = 0.0001 : oForex.PriceFactor = 100000
        ' 500000 units x 0.0002 = 100; the price 1.085 does not change the result.
        Assert.Equal(100.0, oCommissions.CalculateCommissions(oForex, enuSymbolType.enuSymbolTypeForex, 500000, 1.085, True), 6)
        ' The same forex trade with the last argument False costs nothing.
        Assert.Equal(0.0, oCommissions.CalculateCommissions(oForex, enuSymbolType.enuSymbolTypeForex, 500000, 1.085, False))
    End Sub

    ''' <summary>
    ''' Two sinks subscribe under one broker, one of them leaves, and events for that broker and for
    ''' another broker are sent.
    ''' </summary>
    <Fact>
    Public Sub NotificationsReachTheirSubscribers()
        Dim oManager As New CNotificationManager
        Dim oFirst As New COrderSink("first"), oSecond As New COrderSink("second")
        Dim sFirst As String = Nothing, sSecond As String = Nothing
        Dim oOrder As IOrder = NewOrder("3001", "IBM", IOrder.enuOrderAction.enuBuy, 10, 250)

        ' Each subscription hands back its own cookie through the last argument, and unsubscribing
        ' uses that cookie.
        oManager.AdviseOrderEvents(BROKER, oFirst, sFirst)
        oManager.AdviseOrderEvents(BROKER, oSecond, sSecond)
        Assert.NotEqual(sFirst, sSecond)

        oManager.NotifyOrderEvent(BROKER, CNotificationManager.enuOrderEvent.enuOrderSubmitted, oOrder)
        ' From here on, only the first sink is subscribed.
        oManager.UnadviseOrderEvents(BROKER, sSecond)
        oManager.NotifyOrderEvent(BROKER, CNotificationManager.enuOrderEvent.enuOrderExecuted, oOrder)
        ' A different broker name reaches no sink.
        oManager.NotifyOrderEvent("Other broker", CNotificationManager.enuOrderEvent.enuOrderRemoved, oOrder)

        ' Each event reaches the sink method of the same name, and the first sink sees both events
        ' in order.
        Assert.Equal({"Submitted 3001", "Executed 3001"}, oFirst.Events.ToArray())
        Assert.Equal({"Submitted 3001"}, oSecond.Events.ToArray())

        ' The stop and target a strategy left for the order, kept by account, symbol and date.
        Dim oNotes As IOrderNotificationCollection = New COrderNotificationCollection
        Dim oNote As IOrderNotification = New COrderNotification
        oNote.AccountName = ACCOUNT : oNote.Symbol = "IBM" : oNote.Country = "US" : oNote.Exchange = "NYSE"
        oNote.SymbolType = enuSymbolType.enuSymbolTypeStock : oNote.Date = #3/2/2026#
        oNote.ProfitStopLevel = 262.5 : oNote.LossStopLevel = 243.75
        oNotes.AddNotification(oNote)

        ' The same six values used to store the note (account, symbol, country, exchange, type and
        ' date) find it again.
        Assert.True(oNotes.ContainsNotification(ACCOUNT, "IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, #3/2/2026#))
        Assert.Equal(243.75, oNotes(ACCOUNT, "IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, #3/2/2026#).LossStopLevel)
        Assert.Equal(262.5, oNotes.NotificationsByAccount(ACCOUNT).Single().ProfitStopLevel)
    End Sub

    ''' <summary>
    ''' The manager keeps condition text in a DAO table and reuses the index of text it already
    ''' holds.
    ''' </summary>
    <Fact>
    Public Sub ConditionLookupOverDao()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "otbase2021-results-" & Guid.NewGuid().ToString("N") & ".mdb")
        Dim oDB As dao.Database = New dao.DBEngine().CreateDatabase(sFile, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        Try
            ' The table, its two unique indexes and the two parameterized saved queries are
            ' created before CConditionManager is built over the database.
            oDB.Execute("CREATE TABLE ConditionInfo (ConditionIndex COUNTER, Condition TEXT(255))")
            oDB.Execute("CREATE UNIQUE INDEX ConditionInfo_SEEK_CONDITIONS ON ConditionInfo (Condition)")
            oDB.Execute("CREATE UNIQUE INDEX ConditionInfo_SEEK_INDEX ON ConditionInfo (ConditionIndex)")
            oDB.CreateQueryDef("ConditionInfo_INSERT_CONDITION", "PARAMETERS parCondition Text; INSERT INTO ConditionInfo (Condition) VALUES ([parCondition])")
            oDB.CreateQueryDef("ConditionInfo_DELETE_CONDITION", "PARAMETERS parCondition Text; DELETE FROM ConditionInfo WHERE Condition = [parCondition]")

            Dim oConditions As New CConditionManager(oDB)
            oConditions.SetCondition("RSI(14) > 70")
            ' The counter starts at 1, so the first text gets 1 and the next gets 2.
            Assert.Equal(1, oConditions.ConditionIndex)
            oConditions.SetCondition("Close crosses above SMA(50)")
            Assert.Equal(2, oConditions.ConditionIndex)
            ' Text already stored is found again with index 1, not inserted twice.
            oConditions.SetCondition("RSI(14) > 70")
            Assert.Equal(1, oConditions.ConditionIndex)
            Assert.Equal("Close crosses above SMA(50)", oConditions.GetCondition(2))

            ' DeleteConditionInfo removes the current condition, so that condition is set first.
            oConditions.SetCondition("Close crosses above SMA(50)")
            Assert.True(oConditions.DeleteConditionInfo())
            ' A new manager over the same database no longer finds index 2.
            Assert.Equal("", New CConditionManager(oDB).GetCondition(2))

            ' An empty condition yields -1, while a manager with no database yields 0.
            oConditions.SetCondition("")
            Assert.Equal(-1, oConditions.ConditionIndex)
        Finally
            ' Runs even when an assertion fails, so the database is closed before its file is
            ' deleted.
            oDB.Close()
            File.Delete(sFile)
        End Try
    End Sub

#End Region

#Region "Rules the jobs rest on"

    ''' <summary>
    ''' Running UpdatePositionPL twice must recompute realized P/L rather than add to it; adding
    ''' would double 1000 to 2000.
    ''' </summary>
    <Fact>
    Public Sub RealizedPLIsTheSameWhenUpdatedAgain()
        Dim oPosition As IPosition = New CPosition
        oPosition.SymbolType = enuSymbolType.enuSymbolTypeFuture
        ' Each point is worth 50 in both P/L figures.
        oPosition.PriceFactor = 50
        oPosition.AddTransaction("1", #3/2/2026#, IOrder.enuOrderAction.enuSellShort, IOrder.enuOrderType.enuMarket, False, -2, 5100, 0, 0, 0)
        oPosition.AddTransaction("2", #3/3/2026#, IOrder.enuOrderAction.enuCover, IOrder.enuOrderType.enuMarket, False, -1, 5090, 0, 0, 0)

        CPositionUtils.UpdatePositionPL(oPosition, 5080)
        CPositionUtils.UpdatePositionPL(oPosition, 5085)

        Assert.Equal(1000.0, oPosition.RealizedPL)     ' short 2 from 5100 to 5090, factor 50
        Assert.Equal(250.0, oPosition.CurrentPL)       ' short 1 from 5090 to 5085
    End Sub

    <Fact>
    Public Sub PercentCommissionsAreCappedByTradeValue()
        Dim oCommissions As ICommissions = New CCommissions
        oCommissions.CommissionTypeStocks = enuCalculationMethod.enuCalculationMethodPercent
        oCommissions.CommissionStocks = 0.5
        oCommissions.CommissionReferenceStocks = enuCommissionReference.enuShareContract
        ' The cap here is a percent of the trade value, not a fixed amount.
        oCommissions.MaxCommissionEnabled = True
        oCommissions.MaxCommissionType = enuCalculationMethod.enuCalculationMethodPercent
        oCommissions.MaxCommission = 0.25

        ' 0.5 % of 50 per share is 0.25 x 200 = 50, capped at 0.25 % of the 10,000 traded.
        Assert.Equal(25.0, oCommissions.CalculateCommissions(Nothing, enuSymbolType.enuSymbolTypeStock, 200, 50, True), 6)
        ' Per trade, the unit rate is charged once.
        oCommissions.CommissionReferenceStocks = enuCommissionReference.enuTrade
        Assert.Equal(0.25, oCommissions.CalculateCommissions(Nothing, enuSymbolType.enuSymbolTypeStock, 200, 50, True), 6)
    End Sub

    ''' <summary>
    ''' Without a database, SetCondition leaves the index at 0, lookups return "", and deletion
    ''' reports False.
    ''' </summary>
    <Fact>
    Public Sub WithoutADatabaseNoConditionIsLookedUp()
        Dim oConditions As New CConditionManager(Nothing)
        oConditions.SetCondition("RSI(14) > 70")
        Assert.Equal(0, oConditions.ConditionIndex)
        Assert.Equal("", oConditions.GetCondition(1))
        Assert.False(oConditions.DeleteConditionInfo())
    End Sub

    ''' <summary>
    ''' Transactions are ordered by date, not by insertion: B is added first but dated later, so A
    ''' is at index 0.
    ''' </summary>
    <Fact>
    Public Sub TransactionsStaySortedByDate()
        Dim oPosition As IPosition = New CPosition
        oPosition.AddTransaction("B", #3/5/2026#, IOrder.enuOrderAction.enuSell, IOrder.enuOrderType.enuLimit, False, 0, 12, 0, 0, 0)
        oPosition.AddTransaction("A", #3/2/2026#, IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuLimit, False, 10, 11, 0, 0, 0)
        Assert.Equal("A", oPosition(0).sOrderNumber)
        Assert.Equal("B", oPosition(1).sOrderNumber)

        ' Deleting index 0 removes A, and B, at 12, moves to index 0.
        oPosition.DeleteTransaction(0)
        Assert.Equal(1, oPosition.NumTransactions)
        Assert.Equal(12.0, oPosition(0).dPrice)
    End Sub

    ''' <summary>
    ''' The order is written with ToBinary and read into a fresh COrder; the stream is rewound to 0
    ''' between the two steps.
    ''' </summary>
    <Fact>
    Public Sub AnOrderSurvivesItsBinaryForm()
        Dim oOrder As IOrder = NewOrder("4001", "QQQ", IOrder.enuOrderAction.enuSellShort, 30, 520.75)
        oOrder.TimeLimit = 15
        Dim oCopy As IOrder = New COrder
        Using oStream As New MemoryStream()
            oOrder.ToBinary(New BinaryWriter(oStream))
            oStream.Position = 0
            oCopy.FromBinary(New BinaryReader(oStream))
        End Using

        Assert.Equal("4001", oCopy.OrderNumber)
        Assert.Equal("QQQ", oCopy.Symbol)
        Assert.Equal(IOrder.enuOrderAction.enuSellShort, oCopy.OrderAction)
        Assert.Equal(30.0F, oCopy.Quantity)
        Assert.Equal(520.75, oCopy.LimitPrice)
        Assert.Equal(15, oCopy.TimeLimit)
    End Sub

    ''' <summary>
    ''' Both Clone and a binary round trip must keep the two legs in order, with the short leg's
    ''' action, size and price.
    ''' </summary>
    <Fact>
    Public Sub ASpreadOrderKeepsItsLegs()
        Dim oOrder As IOrder = NewOrder("5001", "KO/PEP", IOrder.enuOrderAction.enuBuy, 100, 0.35)
        Dim oLong As IMultiLeg = New CMultiLeg, oShort As IMultiLeg = New CMultiLeg
        oLong.Symbol = "KO" : oLong.SymbolType = enuSymbolType.enuSymbolTypeStock : oLong.OrderAction = IOrder.enuOrderAction.enuBuy : oLong.Quantity = 100 : oLong.LastPrice = 62.1
        oShort.Symbol = "PEP" : oShort.SymbolType = enuSymbolType.enuSymbolTypeStock : oShort.OrderAction = IOrder.enuOrderAction.enuSellShort : oShort.Quantity = 40 : oShort.LastPrice = 171.4
        oOrder.MultiLegs = New List(Of IMultiLeg) From {oLong, oShort}
        oOrder.MultiLeg = True
        oOrder.NumMultiLegs = 2

        Dim oClone As IOrder = oOrder.Clone()
        Dim oCopy As IOrder = New COrder
        Using oStream As New MemoryStream()
            oOrder.ToBinary(New BinaryWriter(oStream))
            oStream.Position = 0
            oCopy.FromBinary(New BinaryReader(oStream))
        End Using

        For Each oLegs As List(Of IMultiLeg) In {oClone.MultiLegs, oCopy.MultiLegs}
            Assert.Equal({"KO", "PEP"}, oLegs.Select(Function(o) o.Symbol).ToArray())
            Assert.Equal(IOrder.enuOrderAction.enuSellShort, oLegs(1).OrderAction)
            Assert.Equal(40.0F, oLegs(1).Quantity)
            Assert.Equal(171.4, oLegs(1).LastPrice)
        Next
        ' The clone holds its own leg objects, not the source's.
        Assert.NotSame(oShort, oClone.MultiLegs(1))
    End Sub

    ''' <summary>
    ''' A clone of the default account keeps its deposit and commission rate; SetDefaultAccount
    ''' returns True for a name already in the collection.
    ''' </summary>
    <Fact>
    Public Sub AnAccountKeepsItsTransactionsAndCommissions()
        Dim oAccounts As IAccountCollection = New CAccountCollection
        Dim oAccount As IAccount = New CAccount
        oAccount.AccountName = ACCOUNT
        oAccount.AddTransaction(#3/1/2026#, IAccount.enuTransactionType.enuDeposit, 25000, "opening deposit")
        oAccount.Commissions.CommissionStocks = 0.005
        oAccounts.AddAccount(ACCOUNT, oAccount)
        oAccounts.AddAccount("Paper 2", New CAccount)
        Assert.True(oAccounts.SetDefaultAccount(ACCOUNT))

        Dim oClone As IAccount = oAccounts.DefaultAccount.Clone()
        Assert.Equal(1, oClone.NumTransactions)
        Assert.Equal(25000.0, oClone(0).dAmount)
        Assert.Equal(0.005, oClone.Commissions.CommissionStocks)
        Assert.Equal(2, oAccounts.NumAccounts)
    End Sub

    ''' <summary>
    ''' A translation maps one order type and time in force to another for a broker, and
    ''' GetTranslation writes the result through its last two arguments.
    ''' </summary>
    <Fact>
    Public Sub PaperOrdersTranslateToTheBrokersKinds()
        Dim oTranslation As New COrderTranslation
        Dim nType As IOrder.enuOrderType, nTIF As IOrder.enuTimeInForce
        oTranslation.AddTranslation(BROKER, IOrder.enuOrderType.enuMarketClose, IOrder.enuTimeInForce.enuDay, IOrder.enuOrderType.enuMarket, IOrder.enuTimeInForce.enuOPG)

        oTranslation.GetTranslation(BROKER, IOrder.enuOrderType.enuMarketClose, IOrder.enuTimeInForce.enuDay, nType, nTIF)
        Assert.Equal(IOrder.enuOrderType.enuMarket, nType)
        Assert.Equal(IOrder.enuTimeInForce.enuOPG, nTIF)

        ' Another broker has no translation: the kinds the caller preset stay.
        nType = IOrder.enuOrderType.enuMarketClose : nTIF = IOrder.enuTimeInForce.enuDay
        ' Nothing is registered for this broker, so both outputs keep their preset values.
        oTranslation.GetTranslation("Other broker", IOrder.enuOrderType.enuMarketClose, IOrder.enuTimeInForce.enuDay, nType, nTIF)
        Assert.Equal(IOrder.enuOrderType.enuMarketClose, nType)
        Assert.Equal(IOrder.enuTimeInForce.enuDay, nTIF)
    End Sub

    ''' <summary>
    ''' The default route is the one with the DefaultRoute flag set; removing it leaves no default
    ''' rather than picking another.
    ''' </summary>
    <Fact>
    Public Sub TheDefaultRouteIsTheFlaggedOne()
        Dim oRoutes As IRouteCollection = New CRouteCollection
        Dim oSmart As IRoute = New CRoute, oDirect As IRoute = New CRoute
        oSmart.Name = "SMART" : oSmart.AllowGTC = True
        oDirect.Name = "ARCA" : oDirect.DefaultRoute = True
        oRoutes.AddRoute(oSmart.Name, oSmart)
        oRoutes.AddRoute(oDirect.Name, oDirect)

        Assert.Equal("ARCA", oRoutes.DefaultRoute.Name)
        Assert.True(oRoutes("SMART").AllowGTC)
        oRoutes.RemoveRoute("ARCA")
        Assert.Null(oRoutes.DefaultRoute)
        Assert.Equal(1, oRoutes.NumRoutes)
    End Sub

    ''' <summary>
    ''' Two closed spans, S2 (3/2 to 3/4) and S9 (3/9 to 3/20), are queried against 3/1 to 3/10.
    ''' With False only S2, which lies wholly inside the window, comes back; with True, S9, which
    ''' starts inside but ends after it, is added as well.
    ''' </summary>
    <Fact>
    Public Sub ClosedPositionsAreFoundByInterval()
        Dim oHistory As IPositionHistCollection = New CPositionHistCollection
        Dim oManager As IPositionManager = New CPositionManager
        oManager.ID = "H1" : oManager.AccountName = ACCOUNT
        For Each oSpan As Date() In {New Date() {#3/2/2026#, #3/4/2026#}, New Date() {#3/9/2026#, #3/20/2026#}}
            Dim oPosition As IPosition = New CPosition
            oPosition.Symbol = "S" & oSpan(0).Day : oPosition.EntryDate = oSpan(0) : oPosition.ExitDate = oSpan(1)
            oManager.AddPosition(oPosition)
        Next
        oHistory.AddPosition(oManager)

        Assert.Equal({"S2"}, oHistory.SubPositionsByAccountAndInterval(ACCOUNT, #3/1/2026#, #3/10/2026#, False).Select(Function(o) o.Symbol).ToArray())
        ' Symbols are sorted before comparing, so the result depends only on which positions come
        ' back.
        Assert.Equal({"S2", "S9"}, oHistory.SubPositionsByAccountAndInterval(ACCOUNT, #3/1/2026#, #3/10/2026#, True).Select(Function(o) o.Symbol).OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub LoadingARecordReplacesWhatWasHeld()
        ' Each object is written, gains an item, and is loaded back from its record.
        Dim oAccount As IAccount = New CAccount, oPosition As IPosition = New CPosition
        Dim oOrder As IOrder = NewOrder("6001", "KO/PEP", IOrder.enuOrderAction.enuBuy, 10, 0.35)
        oPosition.AddTransaction("1", #3/2/2026#, IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuMarket, False, 10, 60, 0, 0, 600)
        Dim oKO As IMultiLeg = New CMultiLeg : oKO.Symbol = "KO"
        oOrder.MultiLegs = New List(Of IMultiLeg) From {oKO}
        oOrder.MultiLeg = True : oOrder.NumMultiLegs = 1
        ' The three records share one stream and are read back in the order they were written,
        ' each FromBinary continuing where the previous one stopped.
        Using oStream As New MemoryStream()
            Dim oWriter As New BinaryWriter(oStream)
            oAccount.ToBinary(oWriter) : oPosition.ToBinary(oWriter) : oOrder.ToBinary(oWriter)
            oStream.Position = 0
            ' Added after writing, so the record holds no transactions and loading must clear this
            ' one.
            oAccount.AddTransaction(#3/1/2026#, IAccount.enuTransactionType.enuDeposit, 25000, "not in the record")
            Dim oReader As New BinaryReader(oStream)
            oAccount.FromBinary(oReader) : oPosition.FromBinary(oReader) : oOrder.FromBinary(oReader)
        End Using
        Assert.Equal(0, oAccount.NumTransactions)
        ' The position keeps its one transaction and the order its one leg; loading did not append
        ' to what was already held.
        Assert.Equal(1, oPosition.NumTransactions)
        Assert.Equal(1, oOrder.MultiLegs.Count)
    End Sub

    ''' <summary>
    ''' A copy must get its own legs and contracts, with no leg added twice.
    ''' </summary>
    <Fact>
    Public Sub ACopiedOrderHasItsOwnLegsAndContracts()
        Dim oSource As IOrder = NewOrder("7001", "KO", IOrder.enuOrderAction.enuBuy, 1, 2.5)
        oSource.SymbolType = enuSymbolType.enuSymbolTypeOption : oSource.OptionContract = New COption
        Dim oLeg As IMultiLeg = New CMultiLeg
        oLeg.Symbol = "KO" : oLeg.SymbolType = enuSymbolType.enuSymbolTypeOption : oLeg.OptionContract = New COption
        oLeg.OptionContract.StrikePrice = 60
        oSource.MultiLegs = New List(Of IMultiLeg) From {oLeg}
        oSource.MultiLeg = True : oSource.NumMultiLegs = 1

        ' Copied twice, as a status update does: one leg, and contracts of its own.
        Dim oCopy As IOrder = New COrder
        ' Two CopyProperties calls in a row must leave one leg, not two.
        oCopy.CopyProperties(oSource) : oCopy.CopyProperties(oSource)
        Assert.Equal(1, oCopy.MultiLegs.Count)
        Assert.NotSame(oSource.OptionContract, oCopy.OptionContract)
        ' Changing the copy's leg strike to 65 leaves the source leg at 60.
        oCopy.MultiLegs(0).OptionContract.StrikePrice = 65
        Assert.Equal(60.0F, oLeg.OptionContract.StrikePrice)
    End Sub

    ''' <summary>
    ''' AddOrder skips Nothing; the real order then comes back as position 1 and is the only order
    ''' found by number or by account.
    ''' </summary>
    <Fact>
    Public Sub TheHistoryGivesPositionsAndSkipsEmptyEntries()
        Dim oHistory As IOrderHistoryList = New COrderHistoryList
        oHistory.AddOrder(Nothing)
        Assert.Equal(1, oHistory.AddOrder(NewOrder("8001", "KO", IOrder.enuOrderAction.enuBuy, 10, 60)))
        Assert.Equal("8001", oHistory.GetOrderByNumber("8001").OrderNumber)
        Assert.Equal("8001", oHistory.OrdersByAccount(ACCOUNT).Single().OrderNumber)
    End Sub

    ''' <summary>
    ''' EditTransaction takes no fee or leg-flag argument, so those keep 2.5 and True while the size
    ''' and value change to 12 and 12 x 61 = 732.
    ''' </summary>
    <Fact>
    Public Sub AnEditedTransactionKeepsItsFeesAndLegFlag()
        Dim oPosition As IPosition = New CPosition
        oPosition.AddTransaction("1", #3/2/2026#, IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuLimit, True, 10, 60, 1, 2.5, 600)
        oPosition.EditTransaction(0, "1", #3/2/2026#, IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuLimit, 12, 61, 1, 732)
        Assert.Equal(12.0F, oPosition(0).fQuantity)
        Assert.Equal(2.5, oPosition(0).dFees)
        Assert.True(oPosition(0).bMultiLeg)
    End Sub

#End Region

    ''' <summary>An order-event subscriber that writes down what it hears.</summary>
    Private Class COrderSink
        Implements IOrderEventsNotify

        ''' <summary>
        ''' Labels in arrival order, each made of the event name and the order number.
        ''' </summary>
        Public ReadOnly Events As New List(Of String)
        Private ReadOnly msName As String

        Public Sub New(ByVal sName As String)
            msName = sName
        End Sub

        Public ReadOnly Property Name As String Implements IOrderEventsNotify.Name
            Get
                Return msName
            End Get
        End Property

        Public Sub OrderSubmitted(oOrder As IOrder) Implements IOrderEventsNotify.OrderSubmitted
            Events.Add("Submitted " & oOrder.OrderNumber)
        End Sub
        Public Sub OrderAcknowledged(oOrder As IOrder) Implements IOrderEventsNotify.OrderAcknowledged
            Events.Add("Acknowledged " & oOrder.OrderNumber)
        End Sub
        Public Sub OrderExecuted(oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuted
            Events.Add("Executed " & oOrder.OrderNumber)
        End Sub
        Public Sub OrderExecuting(oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuting
            Events.Add("Executing " & oOrder.OrderNumber)
        End Sub
        Public Sub OrderReplacePlaced(oOrder As IOrder) Implements IOrderEventsNotify.OrderReplacePlaced
            Events.Add("ReplacePlaced " & oOrder.OrderNumber)
        End Sub
        Public Sub OrderReplaceRejected(oOrder As IOrder) Implements IOrderEventsNotify.OrderReplaceRejected
            Events.Add("ReplaceRejected " & oOrder.OrderNumber)
        End Sub
        Public Sub OrderRemoved(oOrder As IOrder) Implements IOrderEventsNotify.OrderRemoved
            Events.Add("Removed " & oOrder.OrderNumber)
        End Sub
        ''' <summary>
        ''' Only the order number is recorded; sError is not.
        ''' </summary>
        Public Sub OrderSubmissionError(oOrder As IOrder, sError As String) Implements IOrderEventsNotify.OrderSubmissionError
            Events.Add("SubmissionError " & oOrder.OrderNumber)
        End Sub
        Public Sub OrderHistoryAdded(oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryAdded
            Events.Add("HistoryAdded " & oOrder.OrderNumber)
        End Sub
        Public Sub OrderHistoryRemoved(oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryRemoved
            Events.Add("HistoryRemoved " & oOrder.OrderNumber)
        End Sub
    End Class

End Class
