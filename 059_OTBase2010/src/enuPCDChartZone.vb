Imports System.Runtime.InteropServices

<Guid("6431560D-B483-4FA7-A461-EEA8AE2AD26C")> Public Enum enuPCDChartZone
  ''' <summary>
  ''' None and SystemPlot are negative, so they never collide with the positive zone numbers.
  ''' </summary>
  enuChartZoneNone = -1
  enuChartZoneSystemPlot = -2
  enuChartZonePricePlot = 1 'could include indicator overlay
  enuChartZonePriceScale = 2
  enuChartZoneVolumePlot = 3
  enuChartZoneVolumeScale = 4
  enuChartZoneStops = 5
' The following 16 values need to be continuous in
' order for the picbox to return a correct index
  enuNumPlotAreas = 16
  ''' <summary>
  ''' Each plot zone equals enuNumPlotAreas plus its number, e.g. Plot1 = 16 + 1 = 17 and Plot16 =
  ''' 16 + 16 = 32.
  ''' </summary>
  enuChartZonePlot1 = 17
  enuChartZonePlot2 = 18
  enuChartZonePlot3 = 19
  enuChartZonePlot4 = 20
  enuChartZonePlot5 = 21
  enuChartZonePlot6 = 22
  enuChartZonePlot7 = 23
  enuChartZonePlot8 = 24
  enuChartZonePlot9 = 25
  enuChartZonePlot10 = 26
  enuChartZonePlot11 = 27
  enuChartZonePlot12 = 28
  enuChartZonePlot13 = 29
  enuChartZonePlot14 = 30
  enuChartZonePlot15 = 31
  enuChartZonePlot16 = 32
' The following 16 values need to be continuous in
' order for the picbox to return a correct index
  enuChartZonePlotScale1 = 33  'could include indicator values on the scale
  ''' <summary>
  ''' Each scale zone equals 32 plus its number, so Scale1 = 33 and Scale16 = 48, right after
  ''' Plot16.
  ''' </summary>
  enuChartZonePlotScale2 = 34
  enuChartZonePlotScale3 = 35
  enuChartZonePlotScale4 = 36
  enuChartZonePlotScale5 = 37
  enuChartZonePlotScale6 = 38
  enuChartZonePlotScale7 = 39
  enuChartZonePlotScale8 = 40
  enuChartZonePlotScale9 = 41
  enuChartZonePlotScale10 = 42
  enuChartZonePlotScale11 = 43
  enuChartZonePlotScale12 = 44
  enuChartZonePlotScale13 = 45
  enuChartZonePlotScale14 = 46
  enuChartZonePlotScale15 = 47
  enuChartZonePlotScale16 = 48
' turns to the left edge when zoomed on the actual chart
  enuChartZoneFibST = 49
  ''' <summary>
  ''' The Fib zones and Chevron continue at 49 to 52, directly after PlotScale16.
  ''' </summary>
  enuChartZoneFibMT = 50
  enuChartZoneFibLT = 51
  enuChartZoneChevron = 52
End Enum
