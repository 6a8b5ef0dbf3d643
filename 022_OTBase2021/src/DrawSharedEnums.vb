' Declares COM-visible enums shared by the drawing code: the chart zone a point falls in, the
' active graphic tool mode, raster drawing modes and fill styles. The zone enum mixes explicit and
' implicit values, so the position of each member fixes its number.
Imports System.Runtime.InteropServices

<GuidAttribute("08D5E256-EE13-4A89-BCC9-56C1F436BACD")>
Public Enum enuPCDChartZone As Integer
    ''' <summary>
    ''' Negative values keep these non-plot zones apart from the positive zones that follow.
    ''' </summary>
    enuChartZoneNone = -1
    enuChartZoneSystemPlot = -2

    enuChartZonePricePlot = 1
    enuChartZonePriceScale = 2
    enuChartZoneVolumePlot = 3
    enuChartZoneVolumeScale = 4
    enuChartZoneStops = 5
    ''' <summary>
    ''' Besides its own value, 16 seeds the implicit count: enuChartZonePlot1 is 17 and
    ''' enuChartZonePlot16 is 32.
    ''' </summary>
    enuNumPlotAreas = 16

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

    ''' <summary>
    ''' The count continues, so enuChartZonePlotScale1 is 33 and enuChartZonePlotScale16 is 48;
    ''' scale zone N equals plot zone N plus 16.
    ''' </summary>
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

    ''' <summary>
    ''' These follow as enuChartZoneFibST 49, enuChartZoneFibMT 50, enuChartZoneFibLT 51 and
    ''' enuChartZoneChevron 52, so adding a member above shifts all of them.
    ''' </summary>
    enuChartZoneFibST
    enuChartZoneFibMT
    enuChartZoneFibLT

    enuChartZoneChevron

End Enum

<GuidAttribute("DD11CFBD-1F66-4204-B983-331F26DC9D75")>
Public Enum enuPCDGraphMode As Integer
    ''' <summary>
    ''' Zero means no tool. The modes carry explicit values 1 to 34 in a different order from
    ''' enuDrawCommand (line is 1 here, but enuDrawLine is 3), so the two cannot be cast into each
    ''' other.
    ''' </summary>
    enuGraphModeNone = 0

    enuGraphModeLine = 1
    enuGraphModeSupport = 2
    enuGraphModeSegment = 3
    enuGraphModeRay = 4
    enuGraphModeText = 5
    enuGraphModeAlert = 6
    enuGraphModeEights = 7
    enuGraphModeLongSignal = 8
    enuGraphModeReinforcingLongSignal = 9
    enuGraphModeShortSignal = 10
    enuGraphModeReinforcingShortSignal = 11
    enuGraphModeFibonacciRetracement = 12
    enuGraphModeRewardRisk = 13
    enuGraphModeDelete = 14
    enuGraphModeFulcrum = 15
    enuGraphModePitchfork = 16
    enuGraphModeRegressionChannel = 17
    enuGraphModeFibonacciArc = 18
    enuGraphModeGannFan = 19
    enuGraphModeTironeLevels = 20
    enuGraphModeCycleLines = 21
    enuGraphModeFibonacciExt = 22
    enuGraphModeArc = 23
    enuGraphModeEllipse = 24
    enuGraphModeRectangle = 25
    enuGraphModeParallelLines = 26
    enuGraphModeVLine = 27
    enuGraphModeArrow = 28
    enuGraphModeTarget = 29
    enuGraphModeInRange = 30
    enuGraphModeOutRange = 31
    enuGraphModeSineWave = 32
    enuGraphModeSupResAlert = 33
    enuGraphModeEightsAlert = 34
End Enum

<GuidAttribute("476C30B1-7370-45F3-A035-5F2061A8A73E")>
Public Enum enuPCDDrawMode
    ''' <summary>
    ''' Values 1 to 16 follow the numbering of the Win32 binary raster operations, for example
    ''' enuDrawXorPen = 7 matching R2_XORPEN and enuDrawCopyPen = 13 matching R2_COPYPEN.
    ''' </summary>
    enuDrawBlack = 1
    enuDrawNotMergePen = 2
    enuDrawMaskNotPen = 3
    enuDrawNotCopyPen = 4
    enuDrawMaskPenNot = 5
    enuDrawNot = 6
    enuDrawXorPen = 7
    enuDrawNotMaskPen = 8
    enuDrawMaskPen = 9
    enuDrawNotXorPen = 10
    enuDrawNop = 11
    enuDrawMergeNotPen = 12
    enuDrawCopyPen = 13
    enuDrawMergePenNot = 14
    enuDrawMergePen = 15
    enuDrawWhite = 16
End Enum

<GuidAttribute("569B67D9-44A7-44EE-A2C1-E29549A99F9D")>
Public Enum enuFillStyle
    ''' <summary>
    ''' The count starts at 1, so 0 is not a member.
    ''' </summary>
    enuFillStyleTransparent = 1
    enuFillStyleOpaque = 2
End Enum
