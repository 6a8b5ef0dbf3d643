Imports System.Threading

''' <summary>
''' Cases for faults mended in OSUtility's signals, margins, settings and utilities.
''' </summary>
Public Class MendsBTests

    Private Class CCallbacks
        Implements INSGenericCallback
        Public ReadOnly IDs As New List(Of Integer)
        Public Sub MyCallback(ByVal nID As Integer) Implements INSGenericCallback.MyCallback
            SyncLock IDs
                IDs.Add(nID)
            End SyncLock
        End Sub
    End Class

    <Fact>
    Public Sub SignalsTakeANewSignalAfterFewerZonesThanSignalsWereSet()
        Dim oSignals As New CSignals()
        oSignals.AddSignal(enuSignals.enuSignalsLong, 2)
        oSignals.AddSignal(enuSignals.enuSignalsExit, 5)
        oSignals.SetPCDChartZone({enuPCDChartZone.enuChartZonePricePlot})
        oSignals.AddSignal(enuSignals.enuSignalsShort, 7)
        Assert.Equal(3, oSignals.NumberOfSignals)
        Assert.Equal({2, 5, 7}, oSignals.ArrRecordNumbers)
    End Sub

    <Fact>
    Public Sub SingleLegMarginIsPriceTimesQuantity()
        Dim oLeg As New CPositionInfo(Nothing, False)
        oLeg.SymbolType = enuSymbolType.enuSymbolTypeStockSpread
        oLeg.EntryPrice = 5
        oLeg.Quantity = -10
        Assert.Equal(50.0#, CTradeStats.Margin(New List(Of CPositionInfo) From {oLeg}, 1), 6)
    End Sub

    <Fact>
    Public Sub DelayCallRunsEveryPendingCallback()
        Dim oCallbacks As New CCallbacks()
        Dim oUtility As New CUtility()
        oUtility.DelayCall(50, 1, oCallbacks)
        oUtility.DelayCall(300, 2, oCallbacks)
        Thread.Sleep(1500)
        Assert.Equal({1, 2}, oCallbacks.IDs)
    End Sub

    <Fact>
    Public Sub OSIOptionSymbolHasThePaddedRootDateAndStrike()
        Assert.Equal("IBM   240119C00150000", New CUtility().BuildOptionSymbolOSI(True, "IBM", #1/19/2024#, 150))
    End Sub

    <Fact>
    Public Sub MarketFilterPrioritiesWithAGapSurviveSaveAndLoad()
        Dim oIni As New CIni()
        oIni.SaveData("DSS", "NumMarketFilters", 2)
        oIni.SaveData("DSS", "MarketFilter_1", "Trend")
        oIni.SaveData("DSS", "MarketFilter_2", "Breadth")
        Dim oSettings As New CProfileDSSSettings()
        oSettings.LoadSettings(oIni)
        oSettings.SetMarketFilterPriority("Breadth", 5)
        oSettings.SaveSettings(oIni)

        Dim oLoaded As New CProfileDSSSettings()
        oLoaded.LoadSettings(oIni)
        Assert.Equal(1, oLoaded.GetMarketFilterPriority("Trend"))
        Assert.Equal(2, oLoaded.GetMarketFilterPriority("Breadth"))
    End Sub

End Class
