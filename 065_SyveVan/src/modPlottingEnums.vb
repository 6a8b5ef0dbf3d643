' Enums here name chart and reporting options as fixed numbers: price scale side, report kinds,
' alert directions, draw modes, chart zones, palette slots, pattern power, pivot types, price
' units, system classes, palettes and parameter types. Each carries a Guid attribute, which gives
' it a fixed type identity when exposed to COM. Every enum except enuReleaseType gives its members
' explicit values, so moving a member does not change any number.
Imports System.Runtime.InteropServices
<Guid("AB9631B3-A552-4493-96C8-CC84573043A5")> _
Public Enum enuPriceScalePosition
  ''' <summary>
  ''' Right is 0, so a new or unset value of this type means the right-hand scale.
  ''' </summary>
  enuPriceScaleRight = 0
  enuPriceScaleLeft = 1
End Enum

<Guid("16B119FA-4F54-4942-A067-C1F562145D8E")> _
Public Enum enuReportTypes
  ''' <summary>
  ''' Report numbers run 0 to 21 with no gaps, one per report kind.
  ''' </summary>
  enuStrategyPerformanceDetail = 0
  enuSymbolPerformanceDetail = 1
  enuStrategyPerformanceSummary = 2
  enuSymbolPerformanceSummary = 3
  enuStrategyPortfolioSimulation = 4
  enuSymbolPortfolioSimulation = 5
  enuVoteLineSummary = 6
  enuVoteLineReport = 7
  enuSystemsSummary = 8
  enuSystemsPerformance = 9
  enuGARuleSummary = 10
  enuPortfolioAccountSummary = 11
  enuPortfolioOrdersPending = 12
  enuPortfolioOpenPositions = 13
  enuPortfolioClosedPositions = 14
  enuPortfolioTransactionHistory = 15
  enuPortfolioScheduleD = 16
  enuPortfolioEquity = 17
  enuTradeReport = 18
  enuTradesStatsReport = 19
  enuConsensusReport = 20
  enuPatternReport = 21
End Enum

<Guid("5A3A8320-BD26-4D9F-9112-A246A9367EFC")> _
Public Enum enuSignalAlertDirections
  ''' <summary>
  ''' Both is 0, so a default-initialized direction covers long and short signals alike.
  ''' </summary>
  Both = 0
  SigLong = 1
  SigShort = 2
End Enum

<Guid("7C2AE607-C1F3-4587-AEDC-2A4F5E755116")> _
Public Enum enuPCDDrawMode
  ''' <summary>
  ''' Numbering starts at 1, so 0 matches no draw mode, and a default-initialized value of this type
  ''' names none of the members.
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

<Guid("4BE54D09-997A-40BC-934E-8BD7F7FC99F5")> _
Public Enum enuReleaseType
  ''' <summary>
  ''' Without explicit values these run 0 to 4 by position, so ALPHARELEASE is 0 and OFFICIALRELEASE
  ''' is 4; inserting a member shifts every later value.
  ''' </summary>
  ALPHARELEASE ' Use this enum value only for unreleased versions when doing a private build.
  BETARELEASE ' Beta release.
  AUTOBUILD ' Used while testing the autobuild version.
  PRERELEASE ' Pre-release. Used for merge purposes and will have bugs. Don't check out such version.
  OFFICIALRELEASE ' Official release.
End Enum

<Guid("7BB23D2B-5EC6-4867-BC41-A3AA81F82B46")> _
Public Enum enuRecalcChart
  ''' <summary>
  ''' All (3) equals SystemPlot (1) Or Refresh (2), so either part can be tested with a bitwise And.
  ''' </summary>
  enuRecalcChartSystemPlot = 1
  enuRecalcChartRefresh = 2
  enuRecalcChartAll = 3
End Enum

'*****************************************************************************************************
' enuPCDChartZone
' Defines the fragment of the chart to draw the chart.
'*****************************************************************************************************
<Guid("6A587CDA-871C-4BD9-89D0-761938E172D3")> _
Public Enum enuPCDChartZone
  enuChartZoneNone = -1
  enuChartZoneSystemPlot = -2
  'Redraw Mask
  enuChartZonePricePlot = 1
  enuChartZonePriceScale = 2
  enuChartZoneVolumePlot = 3
  enuChartZoneVolumeScale = 4
  enuChartZoneStops = 5 'Not used
  'Sub charts
  enuNumPlotAreas = 16
  ''' <summary>
  ''' Sub chart N has the value enuNumPlotAreas + N, so Plot1 is 17 and Plot16 is 32.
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
  'Sub chart scales
  enuChartZonePlotScale1 = 33
  ''' <summary>
  ''' The scale of sub chart N is 32 + N, which is its plot zone plus 16; for example, Plot3 (19)
  ''' pairs with PlotScale3 (35).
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
  ''' <summary>
  ''' The Fibonacci and chevron zones follow the last sub chart scale and take the values 49 to 52.
  ''' </summary>
  enuChartZoneFibST = 49
  enuChartZoneFibMT = 50
  enuChartZoneFibLT = 51
  enuChartZoneChevron = 52
End Enum

' Colors for drawing the chart
<Guid("E39407B0-4A2F-4A00-BFFF-E400BB3201E7")> _
Public Enum enuPCDPalette
  ''' <summary>
  ''' Palette slots run 0 to 30 with no gaps, 31 colors in all.
  ''' </summary>
  enuPalPrice = 0
  enuPalVolume = 1
  enuPalScale = 2
  enuPalScaleText = 3
  enuPalBackground = 4
  enuPalGridlines = 5
  enuPalAsstlines = 6
  enuPalAsstbuytag = 7
  enuPalAsstselltag = 8
  enuPalOverlayplot = 9
  enuPalSysplot1 = 10
  enuPalSysplot2 = 11
  enuPalSysplot3 = 12
  enuPalSysplot4 = 13
  enuPalSysplot5 = 14
  enuPalBorder = 15
  enuPalSigLong = 16
  enuPalSigShort = 17
  enuPalSigExit = 18
  enuPalSidTxt = 19
  enuPalSidTxtSel = 20
  enuPalPcdMarkBT = 21
  enuPalGraphText = 22
  enuPalGraphLine = 23
  enuPalGraphAlert = 24
  enuPalGraphEights = 25
  enuPalSysGenEntry = 26
  enuPalSysGenExit = 27
  enuPalSysConfirmEntry = 28
  enuPalSysConfirmExit = 29
  enuPalSysBlue = 30
End Enum

<Guid("9CFD25DE-D374-44B4-8CE1-5A830656A509")> _
Public Enum enuPatternPower
  enuPatternPowerToolbarDefined = -1
  ''' <summary>
  ''' Off is 0, so a default-initialized value reads as Off, and ToolbarDefined (-1) lies below the
  ''' levels 1 to 5.
  ''' </summary>
  enuPatternPowerOff = 0
  enuPatternPower1 = 1
  enuPatternPower2 = 2
  enuPatternPower3 = 3
  enuPatternPower4 = 4
  enuPatternPower5 = 5
End Enum

<Guid("4D619C21-8F67-497e-B475-219EC4F67D0D")> _
Public Enum enuNTBCalcPrice
  enuInvalid = 0
  enuClose = 1
  enuHighLow = 2
  enuOpenHighLowClose = 3
End Enum

<Guid("57237A4F-5A65-4C85-B62B-09E54FDE1974")> _
Public Enum enuPivotPointType
  ''' <summary>
  ''' Peak is 0, so a default-initialized value is Peak, not Any.
  ''' </summary>
  enuPeak = 0
  enuValley = 1
  enuAny = 2
End Enum

<Guid("BD49BA7C-EE99-4D6D-B3E6-AB66D4FEDB4E")> _
Public Enum enuPriceUnit
  enuPriceUnitNone = 0
  enuPriceUnitATR = 1
  enuPriceUnitPercent = 2
  enuPriceUnitPoints = 3
End Enum

<Guid("0453C99F-24B4-4162-9ECA-5EF6668483EB")> _
Public Enum enuSystemClass
  enuSystemClassOscillator = 0
  enuSystemClassMovingAverage = 1
  enuSystemClassTrend = 2
  enuSystemClassPattern = 3
  enuSystemClassDivergence = 4
End Enum

<Guid("98F98AC7-B236-44F7-BAF8-BF4FFA0C5B75")> _
Public Enum enuSystemPlotType
  ''' <summary>
  ''' None is -1, so a default-initialized value reads as Full (0), not None.
  ''' </summary>
  enuSystemPlotTypeNone = -1
  enuSystemPlotTypeFull = 0
  enuSystemPlotTypeAnnotation = 1
  enuSystemPlotTypeBoth = 2
End Enum

<Guid("9BB76D46-22DC-4BB5-8FEF-B774332A8508")> _
Public Enum enuSystemPalette
  enuSystemPaletteGreen = 0
  enuSystemPaletteBrightPurple = 1
  enuSystemPaletteDarkRed = 2
  enuSystemPaletteDarkGrey = 3
  enuSystemPaletteBrightRed = 4
  enuSystemPaletteWhite = 5
  enuSystemPaletteBlue = 6
End Enum

<Guid("0D96AC01-B5E7-46CE-B7E1-0C85AE4F1E32")> _
Public Enum enuParamType
  ''' <summary>
  ''' Float is 0, so an unset parameter type reads as Float.
  ''' </summary>
  enuParamTypeFloat = 0
  enuParamTypeInteger = 1
  enuParamTypeBoolean = 2
  enuParamTypeString = 3
  enuParamTypeEnum = 4
  enuParamTypePeriod = 5
  enuParamTypePlot = 6
End Enum
