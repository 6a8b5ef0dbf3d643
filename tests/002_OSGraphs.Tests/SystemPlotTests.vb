''' <summary>
''' Exercises CSystemPlot with a CGraphRecorder that collects the graphs and zones the plot adds,
''' over 5 bars closing at 100 to 104 in the price zone. PlotPriceIndicator from 1 to 3 adds one
''' CSystemPlotObj on the price panel, which reads 12, afValues(2), for rec 2. A reversed range (3
''' to 1) adds nothing, and so does any call while DisablePlotting is True. Terminate(True) removes
''' what a later enabled call added.
''' </summary>
Public Class SystemPlotTests

    Private Shared Function NewPlot(ByVal oManager As CGraphRecorder, ByVal nBars As Integer) As CSystemPlot
        Dim oPlot As New CSystemPlot()
        Dim afClose(nBars - 1) As Single
        For i As Integer = 0 To nBars - 1
            afClose(i) = 100 + i
        Next
        oPlot.Initialize(oManager, New CTestDP(afClose), enuPeriodicity.enuPeriodDaily, 1, "Test", enuPlotType.enuPlotTypeSystem, enuPCDChartZone.enuChartZonePricePlot)
        Return oPlot
    End Function

    <Fact>
    Public Sub PlotPriceIndicator_AddsALineOnThePricePanelWithTheValues()
        Dim oManager As New CGraphRecorder()
        Dim oPlot As CSystemPlot = NewPlot(oManager, 5)
        Dim afValues() As Single = {10, 11, 12, 13, 14}
        Dim fValue As Single

        oPlot.PlotPriceIndicator(1, 3, afValues, &HFF, enuLineStyle.enuLineStyleSolid, 1)

        Assert.Equal(1, oManager.Graphs.Count)
        Assert.Equal(1, oPlot.NumGraphs())
        Assert.Equal(enuPCDChartZone.enuChartZonePricePlot, oManager.Zones(0))
        Dim oLine As CSystemPlotObj = Assert.IsType(Of CSystemPlotObj)(oManager.Graphs(0))
        Assert.True(oLine.GetLineValue(2, 2, fValue))
        Assert.Equal(12.0F, fValue)
    End Sub

    <Fact>
    Public Sub DisabledOrReversedRange_PlotsNothing_AndTerminateRemovesGraphs()
        Dim oManager As New CGraphRecorder()
        Dim oPlot As CSystemPlot = NewPlot(oManager, 5)
        Dim afValues() As Single = {10, 11, 12, 13, 14}

        oPlot.PlotPriceIndicator(3, 1, afValues, &HFF, enuLineStyle.enuLineStyleSolid, 1)
        oPlot.DisablePlotting = True
        oPlot.PlotPriceIndicator(0, 4, afValues, &HFF, enuLineStyle.enuLineStyleSolid, 1)
        Assert.Empty(oManager.Graphs)

        oPlot.DisablePlotting = False
        oPlot.PlotPriceIndicator(0, 4, afValues, &HFF, enuLineStyle.enuLineStyleSolid, 1)
        oPlot.Terminate(True)
        Assert.Empty(oManager.Graphs)
    End Sub

End Class
