''' <summary>
''' The broker helpers (modBrokerSDK, built in EldeLin): open P/L, forex spread cost, tick rounding.
''' </summary>
Public Class BrokerTests

    <Fact>
    Public Sub OpenProfitAddsTheMarginTiedUpAndStockProfitIsInCents()
        ' Long 2 lots from 1.2000, now 1.2050, price factor 100000, margin 1000 a lot: 2 x 500 + 2 x 1000.
        Assert.Equal(3000.0, CalcMarginBasedOpenPL(1.2, 1000.0, 100000.0, 1.205, 2), 6)
        ' Below the entry the loss comes off the margin.
        Assert.Equal(500.0, CalcMarginBasedOpenPL(1.2, 1000.0, 100000.0, 1.195, 1), 6)
        Assert.Equal(1234.5, CalcStocksOpenPL(100, 12.345))
        Assert.Equal(-65.5, CalcStocksOpenPL(100, 12.345, 11.69))
    End Sub

    <Fact>
    Public Sub ForexSpreadCostIsTakenInTheAccountCurrency()
        Dim oProfit As New OSUtility.CProfitData
        oProfit.Spread = 2
        oProfit.Pip = 0.0001
        oProfit.PriceFactor = 100000
        oProfit.SetCalculatedFields(0, 1.6)

        oProfit.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter
        Assert.Equal(20.0, CalculateForexCommissions(oProfit, 1.25F), 6)
        oProfit.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyBase
        Assert.Equal(16.0, CalculateForexCommissions(oProfit, 1.25F), 6)
        oProfit.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyNotPresent
        Assert.Equal(12.5, CalculateForexCommissions(oProfit, 1.25F), 6)
    End Sub

    <Fact>
    Public Sub RoundPriceSnapsToTheTickAndLeavesNoLevelOrNoTickAlone()
        Assert.Equal(10.24, RoundPrice(10.237, 0.01))
        Assert.Equal(10.25, RoundPrice(10.237, 0.25))
        Assert.Equal(1235.0, RoundPrice(1234.6, 5))
        Assert.Equal(0.0, RoundPrice(0, 0.01))
        Assert.Equal(10.237, RoundPrice(10.237, 0))
        ' Beyond the Long range CLng overflows and the level comes back as it was.
        Assert.Equal(1.0E+300, RoundPrice(1.0E+300, 0.01))
        Assert.Equal(New Date(2024, 3, 1, 12, 30, 45), CleanDate(New Date(2024, 3, 1, 12, 30, 45, 678)))
    End Sub

End Class
