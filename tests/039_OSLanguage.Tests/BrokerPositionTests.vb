' The position functions read the default broker of the broker manager that the host hands to
' OSUtility (goBrokerManager): the host stand-in's paper broker, holding the positions of
' NAME.positions.csv beside the bars, each priced at the last close of its symbol's bars.
Public Class BrokerPositionTests

    <Fact>
    Public Sub PositionFunctionsReadTheHostsDefaultBroker()
        Dim sDir As String = Path.GetTempPath()
        ' MSFT39: a future (price factor 50, margin 5000) closing at 290.
        File.WriteAllLines(Path.Combine(sDir, "MSFT39.csv"), {"2021-02-12,300,301,289,290,100"})
        File.WriteAllLines(Path.Combine(sDir, "MSFT39.symbol.txt"), {"Type=Future", "Margin=5000", "PriceFactor=50"})
        File.WriteAllLines(Path.Combine(sDir, "TST39.positions.csv"), {"Symbol,Quantity,EntryPrice", "TST39,100,50", "MSFT39,-20,300"})
        OSUtility.modUtilityMain.goBrokerManager = Nothing
        Try
            ' TST39 closes at 129 on its last bar.
            LanguageTests.MakeBars()
            Assert.Equal(2, _modMain.PositionsTotal())
            Assert.Equal(1, _modMain.PositionsLong())
            Assert.Equal(1, _modMain.PositionsShort())
            Assert.Equal("MSFT39", _modMain.PositionsSymbol(1))
            Assert.Equal(-20.0F, _modMain.PositionQuantity(1))
            Assert.Equal(50.0#, _modMain.PositionEntryPrice(0))
            Assert.Equal(129.0#, _modMain.PositionLastPrice(0))
            ' 100 x (129 - 50); 20 contracts x (300 - 290) x 50.
            Assert.Equal(7900.0#, _modMain.PositionCurrentPL(0))
            Assert.Equal(10000.0#, _modMain.PositionCurrentPL(1))
            ' 7900 / 100 / 50 for the stock; the future's gain on its margin, 10000 / 20 / 5000, stays positive.
            Assert.Equal(1.58#, _modMain.PositionCurrentPLPerc(0), 10)
            Assert.Equal(0.1#, _modMain.PositionCurrentPLPerc(1), 10)
        Finally
            File.Delete(Path.Combine(sDir, "TST39.positions.csv"))
            OSUtility.modUtilityMain.goBrokerManager = Nothing
        End Try
    End Sub
End Class
