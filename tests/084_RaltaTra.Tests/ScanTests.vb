''' <summary>
''' Scans as the scan-list tree runs them: a list started from the query list "All Stocks", given rules, then
''' analyzed through CLanraFen.AnalyzeList (compile, evaluate, store the passing symbols).
''' </summary>
Public Class ScanTests

    <Fact>
    Public Sub FundamentalScanKeepsTheStocksInsideThePERange()
        Dim oEngine As New EngineSetup("AAA", "BBB", "CCC", "DDD")
        Dim oLanraFen As New CLanraFen
        oLanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        Dim oSymbolsDB As CClientDatabase = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeStock)
        oSymbolsDB.Execute("UPDATE [Symbols] SET [PE] = 10 WHERE [Symbol] = 'AAA'")
        oSymbolsDB.Execute("UPDATE [Symbols] SET [PE] = 25 WHERE [Symbol] = 'BBB'")
        oSymbolsDB.Execute("UPDATE [Symbols] SET [PE] = 14.5 WHERE [Symbol] = 'CCC'")
        oSymbolsDB.Execute("UPDATE [Symbols] SET [PE] = 3 WHERE [Symbol] = 'DDD'")

        Dim oList As CSymbolList = goSymbolListManager.AddSymbolList(goSymbolListManager.Folders.Item(0), ILanraFenList.enuListType.enuCustomList, "")
        Assert.True(goSymbolListManager.AddStartList(oList, "2"))
        oList.CriteriaRules.AddRule_Range("PE", "Price/Earnings", 5D, 15D)
        ' No sort rule (the list form's blank sort rule): only the range decides.
        oList.SortCriteria = Nothing
        Dim sErrors As String = ""
        Assert.True(oLanraFen.AnalyzeList(oList, True, sErrors), sErrors)

        Dim atSymbols() As TypeSymbol = Nothing
        Dim nNumSymbols As Integer
        Assert.True(oList.GetSymbols(atSymbols, nNumSymbols, True))
        Dim asPassed As New List(Of String)
        For nIndex As Integer = 0 To nNumSymbols - 1
            asPassed.Add(atSymbols(nIndex).sSymbol)
        Next
        asPassed.Sort()
        Assert.Equal(New String() {"AAA", "CCC"}, asPassed.ToArray())
        Assert.Equal(2, oList.CriteriaRules.Item(0).SymbolCount)
    End Sub

    ''' <summary>Each rule's count covers the stocks that pass it and every rule above it; the list keeps those passing all.</summary>
    <Fact>
    Public Sub EachRuleCountsTheStocksThatPassItAndTheRulesAboveIt()
        Dim oEngine As New EngineSetup("AAA", "BBB", "CCC")
        Dim oLanraFen As New CLanraFen
        oLanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        Dim oSymbolsDB As CClientDatabase = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeStock)
        oSymbolsDB.Execute("UPDATE [Symbols] SET [PE] = 10, [Sales] = 500 WHERE [Symbol] = 'AAA'")
        oSymbolsDB.Execute("UPDATE [Symbols] SET [PE] = 12, [Sales] = 2500 WHERE [Symbol] = 'BBB'")
        oSymbolsDB.Execute("UPDATE [Symbols] SET [PE] = 40, [Sales] = 9000 WHERE [Symbol] = 'CCC'")

        Dim oList As CSymbolList = goSymbolListManager.AddSymbolList(goSymbolListManager.Folders.Item(0), ILanraFenList.enuListType.enuCustomList, "")
        Assert.True(goSymbolListManager.AddStartList(oList, "2"))
        oList.CriteriaRules.AddRule_Range("PE", "Price/Earnings", 5D, 15D)
        oList.CriteriaRules.AddRule_LowerRange("Sales", "Sales", 1000D)
        oList.SortCriteria = Nothing
        Dim sErrors As String = ""
        Assert.True(oLanraFen.AnalyzeList(oList, True, sErrors), sErrors)

        Assert.Equal(2, oList.CriteriaRules.Item(0).SymbolCount)
        Assert.Equal(1, oList.CriteriaRules.Item(1).SymbolCount)
        Dim atSymbols() As TypeSymbol = Nothing
        Dim nNumSymbols As Integer
        Assert.True(oList.GetSymbols(atSymbols, nNumSymbols, True))
        Assert.Equal(1, nNumSymbols)
        Assert.Equal("BBB", atSymbols(0).sSymbol)
    End Sub

    ''' <summary>
    ''' The option data a scan hands each symbol's data provider: its chains hold the contracts added (OSI symbols, a
    ''' call and two puts of ABC expiring 18 Dec 2026).
    ''' </summary>
    <Fact>
    Public Sub AnOptionablesChainsHoldTheContractsAddedToIt()
        Dim oOptionable As New COptionable("ABC", "US", "NYSE")
        oOptionable.AddContract(New COptionContract("ABC   261218C00100000", "ABC"))
        oOptionable.AddContract(New COptionContract("ABC   261218P00090000", "ABC"))
        oOptionable.AddContract(New COptionContract("ABC   261218P00110000", "ABC"))

        Assert.Equal(New Single() {100}, oOptionable.Chain(True).Select(Function(o) o.Contract.StrikePrice).ToArray())
        Assert.Equal(New Single() {90, 110}, oOptionable.Chain(False).Select(Function(o) o.Contract.StrikePrice).ToArray())
        Dim oContract As IOptionContract = Nothing
        Assert.True(oOptionable.TryGetContract("ABC   261218P00110000", oContract))
        Assert.False(oContract.Contract.Call)
    End Sub

    ''' <summary>
    ''' A put chain (beside a call) sorted with a comparer (puts in the money first, the stock at 100: the highest strike
    ''' first) is in its order from the first sort on, again after a put is added and sorted with the same comparer, and
    ''' again after the sort field's comparer (expiry, then strike) sorted it in between.
    ''' </summary>
    <Fact>
    Public Sub AnOptionChainSortedWithAComparerIsInItsOrderEachTimeItIsSortedWithIt()
        Dim oOptionable As New COptionable("ABC", "US", "NYSE")
        For Each sContract As String In {"ABC   261218C00100000", "ABC   261218P00090000", "ABC   261218P00100000", "ABC   261218P00110000"}
            oOptionable.AddContract(New COptionContract(sContract, "ABC"))
        Next
        Dim oInTheMoney As New OSUtility.COptionContractITMComparer(100)
        Dim fnStrikes = Function() oOptionable.Chain(False).Select(Function(o) o.Contract.StrikePrice).ToArray()

        oOptionable.Sort(100, oInTheMoney, False)
        Assert.Equal(New Single() {110, 100, 90}, fnStrikes())

        oOptionable.AddContract(New COptionContract("ABC   261218P00120000", "ABC"))
        oOptionable.Sort(100, oInTheMoney, False)
        Assert.Equal(New Single() {120, 110, 100, 90}, fnStrikes())

        oOptionable.Sort(100, Nothing, True)
        Assert.Equal(New Single() {90, 100, 110, 120}, fnStrikes())
        oOptionable.Sort(100, oInTheMoney, False)
        Assert.Equal(New Single() {120, 110, 100, 90}, fnStrikes())
    End Sub

End Class
