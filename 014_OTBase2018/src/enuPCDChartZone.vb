Imports System.Runtime.InteropServices

<Guid("F9A94F4F-2F05-4934-A02E-0A77BB69A52A")> _
 Public Enum enuPCDChartZone

    ' These six constants identify the regions of the price/volume chart.  These
    ' are NOT zeroed.
    enuChartZoneNone = -1
    ''' <summary>
    ''' The negative values sit outside every plot and scale number.
    ''' </summary>
    enuChartZoneSystemPlot = -2
    enuChartZonePricePlot = 1
    enuChartZonePriceScale = 2
    enuChartZoneVolumePlot = 3
    enuChartZoneVolumeScale = 4
    enuChartZoneStops = 5

    ' These constants identify the regions on a multi-plot chart in lieu of the
    ' individual price + volume plot regions of TMS Charts.
    enuNumPlotAreas = 16
    ''' <summary>
    ''' Follows enuNumPlotAreas, so Plot1 = 17 and PlotN = 16 + N. Changing enuNumPlotAreas moves
    ''' every later zone.
    ''' </summary>
    enuChartZonePlot1
    enuChartZonePlot2
    enuChartZonePlot3
    enuChartZonePlot4
    enuChartZonePlot5
    enuChartZonePlot6
    enuChartZonePlot7
    enuChartZonePlot8
    enuChartZonePlot9
    enuChartZonePlot10
    enuChartZonePlot11
    enuChartZonePlot12
    enuChartZonePlot13
    enuChartZonePlot14
    enuChartZonePlot15
    enuChartZonePlot16

    ' These constants identify the regions used to scale the plots in a multi-plot
    ' chart.
    enuChartZonePlotScale1
    ''' <summary>
    ''' PlotScaleN = 32 + N, e.g. PlotScale2 = 34.
    ''' </summary>
    enuChartZonePlotScale2
    enuChartZonePlotScale3
    enuChartZonePlotScale4
    enuChartZonePlotScale5
    enuChartZonePlotScale6
    enuChartZonePlotScale7
    enuChartZonePlotScale8
    enuChartZonePlotScale9
    enuChartZonePlotScale10
    enuChartZonePlotScale11
    enuChartZonePlotScale12
    enuChartZonePlotScale13
    enuChartZonePlotScale14
    enuChartZonePlotScale15
    enuChartZonePlotScale16

    ' Fibonacci zone constants
    enuChartZoneFibST
    ''' <summary>
    ''' The Fibonacci zones are 49 to 51, and enuChartZoneChevron is 52.
    ''' </summary>
    enuChartZoneFibMT
    enuChartZoneFibLT

    ' Chevron zone constant
    enuChartZoneChevron


End Enum
