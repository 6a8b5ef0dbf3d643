' Identifies a chart region. Negative values mark no zone or the system plot, 1 to 5 cover the
' fixed price, volume and stop areas, and blocks of sixteen follow for extra plots and their
' scales.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("AA9A02B1-F51C-4C86-A133-6F685B57D25F")>
Public Enum enuPCDChartZone
	enuChartZoneNone = -1
	enuChartZoneSystemPlot = -2
	enuChartZonePricePlot = 1
	enuChartZonePriceScale
	enuChartZoneVolumePlot
	enuChartZoneVolumeScale
	enuChartZoneStops
	enuNumPlotAreas = 16

	''' <summary>
	''' Plot zones start at 1 + 16 = 17, so Plot16 is 32, PlotScale1 is 33 and PlotScale16 is 48.
	''' Changing enuNumPlotAreas shifts every value from here down.
	''' </summary>
	enuChartZonePlot1 = enuChartZonePricePlot + enuNumPlotAreas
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
	enuChartZonePlotScale1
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
	'Enumerate Fibonacci Retracement as three different Chart Zones
	enuChartZoneFibST
	enuChartZoneFibMT
	enuChartZoneFibLT
	enuChartZoneChevron
End Enum
