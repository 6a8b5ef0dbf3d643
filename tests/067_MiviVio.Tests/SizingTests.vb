''' <summary>
''' The money-management methods as the portfolio simulator calls them: a position size for the
''' trade about to be entered, from the run's equity so far and the method's parameters.
''' </summary>
Public Class SizingTests

    ''' <summary>
    ''' Only current equity is set; counts, averages and invested amounts keep their defaults until
    ''' a test sets them.
    ''' </summary>
    Private Shared Function Run(ByVal dEquity As Double) As CEquityRunDetails
        Return New CEquityRunDetails With {.dCurrentEquity = dEquity}
    End Function

    ''' <summary>
    ''' One long AAA order at price 50; Sized passes the same array both as the orders and as the
    ''' final argument.
    ''' </summary>
    Private Shared Function Trade(ByVal nADV As Integer) As CEquityOrder()
        Return {New CEquityOrder With {.sSymbol = "AAA", .nADV = nADV, .bLong = True, .fCurrentPrice = 50}}
    End Function

    ''' <summary>
    ''' Writes each parameter into the method by its index and leaves it there, so values carry over
    ''' between calls on the same method. When no CEquityParameters are given a fresh default one is
    ''' used, and the margin defaults to 0.
    ''' </summary>
    Private Shared Function Sized(ByVal oMethod As CSimulationMethodBase, ByVal afParams() As Single, ByVal oRun As CEquityRunDetails, ByVal aoOrders() As CEquityOrder, Optional ByVal oParameters As CEquityParameters = Nothing, Optional ByVal dMargin As Double = 0) As Double
        For i As Integer = 0 To afParams.Length - 1
            oMethod.ParameterValue(i) = afParams(i)
        Next
        Return oMethod.CalculateInvestment(Nothing, If(oParameters, New CEquityParameters()), oRun, aoOrders, dMargin, aoOrders)
    End Function

    <Fact>
    Public Sub PercentOfEquityInvestsThatShareOfEquity()
        Dim oMethod As New CSimulationPercentOfEquity()
        Assert.Equal(enuPositionUnit.enuDollars, oMethod.PositionUnit)
        ' 5 percent of 120000 is 6000, checked to two decimals.
        Assert.Equal(6000.0, Sized(oMethod, {5}, Run(120000), Trade(0)), 2)
    End Sub

    <Fact>
    Public Sub KellyUsesTheStartingAmountUntilEnoughTradesHaveClosed()
        Dim oMethod As New CSimulationKelly()
        Dim oRun As CEquityRunDetails = Run(100000)
        oRun.nNumPositionsClosed = 4
        oRun.nNumWinners = 3 : oRun.nNumLosers = 1
        oRun.dAvgProfit = 200 : oRun.dAvgLoss = -100 : oRun.dMaximumLoss = -5000
        ' Only 4 trades have closed, fewer than the 10 the second parameter asks for, so the first
        ' parameter, 8000, comes back as the amount.
        Assert.Equal(8000.0, Sized(oMethod, {8000, 10, 0.5}, oRun, Trade(0)))
        ' 10 closed: 6 winners, reward/risk 2, half Kelly: (0.6 - 0.4 / 2) * 0.5 * 100000 / 5000 = 4,
        ' held up at the margin.
        oRun.nNumPositionsClosed = 10
        oRun.nNumWinners = 6 : oRun.nNumLosers = 4
        Assert.Equal(4.0, Sized(oMethod, {8000, 10, 0.5}, oRun, Trade(0), New CEquityParameters With {.nAllocationMode = enuAllocationMode.enuDefineBuyingPower}), 6)
        ' The same Kelly figure of 4 with a margin of 2500 gives back the 2500.
        Assert.Equal(2500.0, Sized(oMethod, {8000, 10, 0.5}, oRun, Trade(0), New CEquityParameters With {.nAllocationMode = enuAllocationMode.enuDefineBuyingPower}, 2500))
    End Sub

    <Fact>
    Public Sub OptimalFTakesTheRunsOptimalFOfEquityLessWhatIsInvested()
        Dim oMethod As New CSimulationOptimalF()
        Dim oRun As CEquityRunDetails = Run(100000)
        oRun.dOptimalF = 0.25
        ' 0.25 times the 0.5 parameter times 100000 equity is 12500.
        Assert.Equal(12500.0, Sized(oMethod, {0.5}, oRun, Trade(0), New CEquityParameters With {.nAllocationMode = enuAllocationMode.enuDefineBuyingPower}))
        oRun.dABSInvested = 10000
        ' 12500 less the 10000 already invested is 2500; the 40 percent cap, 40000 of 100000, is
        ' not reached.
        Assert.Equal(2500.0, Sized(oMethod, {0.5}, oRun, Trade(0), New CEquityParameters With {.nAllocationMode = enuAllocationMode.enuDefineSingleSymbolAllocation, .bMaxPercent = True, .fMaxPercent = 40}))
    End Sub

    <Fact>
    Public Sub SizeToEquityStepsTheUnitsWithEquity()
        Dim oMethod As New CSimulationSizeToEquity()
        Assert.Equal(enuPositionUnit.enuShares, oMethod.PositionUnit)
        Dim oParameters As New CEquityParameters With {.dblStartingBalance = 100000}
        Assert.Equal(100.0, Sized(oMethod, {100, 10000, 50}, Run(125000), Trade(0), oParameters))
        Dim oRun As CEquityRunDetails = Run(125000)
        oRun.dEquityAtLastOrder = 110000
        ' Only the equity at the last order differs from the call before it, yet the size moves
        ' from 100 to 200 units, so that figure and not current equity alone sets the step.
        Assert.Equal(200.0, Sized(oMethod, {100, 10000, 50}, oRun, Trade(0), oParameters))
        oRun.dCurrentEquity = 85000
        Assert.Equal(50.0, Sized(oMethod, {100, 10000, 50}, oRun, Trade(0), oParameters))
    End Sub

    <Fact>
    Public Sub NNPercentOfEquityFollowsTheLineThroughTheTwoADVPoints()
        Dim oMethod As New CSimulationNNPercentOfEquity()
        ' The line through 2 percent at an ADV of 100000 and 6 percent at 500000 gives 4 percent
        ' at 300000, and 4 percent of 50000 is 2000.
        Assert.Equal(2000.0, Sized(oMethod, {100000, 2, 500000, 6}, Run(50000), Trade(300000)), 6)
        ' Equal ADV points: the second percentage, flat.
        Assert.Equal(3000.0, Sized(oMethod, {100000, 2, 100000, 6}, Run(50000), Trade(300000)), 6)
    End Sub

    <Fact>
    Public Sub NNTradeSizeFollowsTheLineThroughTheTwoADVPoints()
        Dim oMethod As New CSimulationNNTradeSize()
        Assert.Equal(enuPositionUnit.enuShares, oMethod.PositionUnit)
        ' The line through 100 shares at an ADV of 100000 and 500 shares at 500000 gives 250
        ' shares at 250000; with both points at 100000 the result is the second size, 500.
        Assert.Equal(250.0, Sized(oMethod, {100000, 100, 500000, 500}, Run(50000), Trade(250000)))
        Assert.Equal(500.0, Sized(oMethod, {100000, 100, 100000, 500}, Run(50000), Trade(250000)))
    End Sub

    <Fact>
    Public Sub ACloneKeepsTheParameterSettingsUnlessDefaultsAreAsked()
        Dim oMethod As New CSimulationKelly()
        ' Parameter 1 defaults to 10, the same minimum trade count the Kelly sizing test passes
        ' in.
        oMethod.SetParameterFixedValue(1, 25)
        Assert.Equal(25.0F, oMethod.Clone(False).ParameterFixedValue(1))
        Assert.Equal(10.0F, oMethod.Clone(True).ParameterFixedValue(1))
    End Sub

End Class
