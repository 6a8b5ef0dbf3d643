Imports System.Runtime.InteropServices

'---------------------------------------------------------------------------------------------------
' Enumeration of zones in a chart. Dim as byte where possible to save space
'---------------------------------------------------------------------------------------------------
<ComVisible(True), Guid("B993D3F9-8CB7-4F1F-BA96-5FB82A8D3DB2")>
Public Enum enuPCDChartZone
	''' <summary>
	''' None (-1) and SystemPlot (-2) lie below the real zones, which start at 1. Zero is not a
	''' member, so a zero default names no zone.
	''' </summary>
	enuChartZoneNone = -1

	''' <exclude /> Null value of enuPCDChartZone
	enuChartZoneSystemPlot = -2

	' Value 1 thru 6 are strictly nummerical, there is no listing of these values
	' A zone does not necessarily correlate to the plot area of the chart. For example
	' when a chart displays a spread or ratio, there will be 2 entries in the PCDB oject for
	' the top window
	' For this reason it is best to think in terms of WINDOW when thinking of the zones.
	' For example the zone enuChartZoneFibST, enuChartZoneFibMT, and enuChartZoneFibLT
	' all pertain to a combinations of oerview and top window charts, depending on the
	' status of slaves.
	' =====================================================================================
	'
	' NOTE: ALL VALUES OF ENUMERATION ARE USED IN CHECKING RANGES DO NOT ADJUST
	'
	' =====================================================================================

	'-----------------------------------------------------
	'			Price and Volume Zones
	'-----------------------------------------------------
	''' <exclude /> Invalid Price Window
	enuChartZonePricePlot = 1
	enuChartZonePriceScale = 2
	''' <exclude /> Invalid Volume Window
	enuChartZoneVolumePlot = 3
	enuChartZoneVolumeScale = 4

	''' <exclude /> (place holder) does not condem to buffer
	enuChartZoneStops = 5
	'-----------------------------------------------------
	'			Plot Zones
	'-----------------------------------------------------
	''' <exclude /> Applies to System Plot Zones
	enuNumPlotAreas = 16

	''' <exclude /> Does handled differently when slave windows
	enuChartZonePlot1 = enuChartZonePricePlot + enuNumPlotAreas

	''' <summary>
	''' Plot1 is 1 + 16 = 17, so Plot1 through Plot16 take 17 through 32. Changing PricePlot or
	''' NumPlotAreas moves every zone below.
	''' </summary>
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

	''' <exclude /> Invalid System Overlay and Filter Window
	enuChartZonePlotScale1

	''' <summary>
	''' PlotScale1 follows Plot16 at 33, so the scales take 33 through 48.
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

	''' <exclude /> Invalid System Overlay and Filter Window
	enuChartZoneFibST
	''' <summary>
	''' FibST is 49, FibMT 50, FibLT 51 and Chevron 52. Inserting a member anywhere above shifts all
	''' of these codes.
	''' </summary>
	enuChartZoneFibMT
	enuChartZoneFibLT

	'Gann Chevron

	''' <exclude /> does not condmen to buffer
	enuChartZoneChevron

End Enum
''' <exclude />
<ComVisible(True), Guid("A983923B-9DC2-4E1A-99EE-AF319A84D824")>
Public Enum enuPCDDrawMode
	''' <exclude /> Draws using the existing color to draw a pen color.
	enuDrawBlack = 1

	' Draws a line using the color that is the result of combining the screen color and the color attribute of the specified pen
	enuDrawNotMergePen

	''' <exclude /> first combine the colors of the background with the colors of the specified pen, and then invert the result.
	enuDrawMaskNotPen

	''' <exclude /> Copies the inverse of a pen color.
	enuDrawNotCopyPen

	''' <exclude /> Combines the colors that are common to both the screen color and the inverse of the color attributeof the specified pen.
	enuDrawMaskPenNot

	''' <exclude /> Inverts the screen color.
	enuDrawNot

	''' <exclude /> Draws a line using the color that is the result of combining the colors of the screen and the color attribute of the specified pen, but not in both.
	enuDrawXorPen

	''' <exclude /> Draws a line using the color that is the result of combining the colors that are common to both the screen color and the inverse of the color attribute of the pen yet NOT in both.
	enuDrawNotMaskPen

	''' <exclude /> Draws a line using the color attribute of the specified pen.
	enuDrawMaskPen

	''' <exclude /> Draws a line using the color that is the result of combining the colors that are common to both the screen color and the color attribute of the pen, but not common to the background color.
	enuDrawNotXorPen

	''' <exclude /> Doesn't draw a line, leaving the screen color unchanged.
	enuDrawNop

	''' <exclude /> Combines the screen color with the inverse of the color attribute of the specified pen.
	enuDrawMergeNotPen

	''' <exclude /> Copies the color attribute of the specified pen
	enuDrawCopyPen

	''' <exclude /> Combines the inverse of the screen color with the color attribute of the specified pen.
	enuDrawMergePenNot

	''' <exclude /> Combines the specified pen color with the screen color.
	enuDrawMergePen

	''' <exclude /> Draws using white without regard to current color.
	enuDrawWhite = 16
End Enum
''' <exclude />
<ComVisible(True), Guid("41EB575B-13F9-475D-B37F-0A8AF7DC5595")>
Public Enum enuPCDGraphMode
	''' <summary>
	''' Members are numbered by position from 0, ending with SineWave at 32. Only appending keeps
	''' the existing codes seen by COM clients.
	''' </summary>
	enuGraphModeNone = 0
	enuGraphModeLine
	enuGraphModeSupport
	enuGraphModeSegment
	enuGraphModeRay
	enuGraphModeText
	enuGraphModeAlert
	enuGraphModeEights
	enuGraphModeLongSignal
	enuGraphModeReinforcingLongSignal
	enuGraphModeShortSignal
	enuGraphModeReinforcingShortSignal
	enuGraphModeFibonacciRetracement
	enuGraphModeRewardRisk
	enuGraphModeDelete
	enuGraphModeFulcrum
	enuGraphModePitchfork
	enuGraphModeRegressionChannel
	enuGraphModeFibonacciArc
	enuGraphModeGannFan
	enuGraphModeTironeLevels
	enuGraphModeCycleLines
	enuGraphModeFibonacciExt
	enuGraphModeArc
	enuGraphModeEllipse
	enuGraphModeRectangle
	enuGraphModeParallelLines
	enuGraphModeVLine
	enuGraphModeArrow
	enuGraphModeTarget
	enuGraphModeInRange
	enuGraphModeOutRange
	enuGraphModeSineWave
End Enum

''' <summary>
''' Slots are positional from 0: Border is 15, GraphEights 25 and SysBlue 30, for 31 slots in all.
''' </summary>
<ComVisible(True), Guid("4C755847-64FE-41AF-90D8-5C394F25E210")>
Public Enum enuPCDPalette
	enuPalPrice = 0
	enuPalVolume
	enuPalScale
	enuPalScaleText
	enuPalBackground
	enuPalGridlines
	enuPalAsstlines
	enuPalAsstbuytag
	enuPalAsstselltag
	enuPalOverlayplot
	enuPalSysplot1
	enuPalSysplot2
	enuPalSysplot3
	enuPalSysplot4
	enuPalSysplot5
	enuPalBorder
	''' <exclude />
	enuPalSigLong
	''' <exclude />
	enuPalSigShort
	''' <exclude />
	enuPalSigExit
	''' <exclude />
	enuPalSidTxt
	''' <exclude />
	enuPalSidTxtSel
	''' <exclude />
	enuPalPcdMarkBT
	''' <exclude />
	enuPalGraphText
	''' <exclude />
	enuPalGraphLine
	''' <exclude />
	enuPalGraphAlert
	enuPalGraphEights

	''' <exclude />
	enuPalSysGenEntry
	''' <exclude />
	enuPalSysGenExit
	''' <exclude />
	enuPalSysConfirmEntry
	''' <exclude />
	enuPalSysConfirmExit
	''' <exclude />
	enuPalSysBlue
End Enum

''' <exclude />
Public Enum enuPairRatioDateType
	''' <exclude />
	BacketestEnd					'(0)	FIRST IN OLD COLLECTION
	''' <exclude />
	FloatDate		'Must be getdataenddate
	''' <exclude />
	Current
	''' <exclude />
	Dynamic
End Enum
<ComVisible(True), Guid("66ECEAB6-1806-4553-8432-FCBEEAE57E8B")> _
Public Enum enuParamType
	enuParamTypeFloat = 0
	enuParamTypeInteger
	enuParamTypeBoolean
	enuParamTypeString
	enuParamTypeEnum
	enuParamTypePeriod
	enuParamTypePlot
End Enum

''' <summary>
''' Every member is negative and None is -7, so a zero default matches no direction.
''' </summary>
<Guid("C9DFFA52-7B0C-4AD6-AC04-5329FB8FB512")>
Public Enum enuPatternDirection
	enuLongCurrent = -1
	enuLongRecent = -2
	enuLongDistant = -3
	enuShortCurrent = -4
	enuShortRecent = -5
	enuShortDistant = -6
	enuNone = -7
	enuBoth = -8
End Enum

<ComVisible(True), Guid("7FA597F4-BA09-4A76-9EDD-CD081D9F86E0")>
Public Enum enuPatternPower
	enuPatternPowerToolbarDefined = -1
	enuPatternPowerOff = 0
	enuPatternPower1 = 1
	enuPatternPower2 = 2
	enuPatternPower3 = 3
	enuPatternPower4 = 4
	enuPatternPower5 = 5
End Enum

''' <summary>
''' The non-time charts are negative and time bars run from Ticks (0) to Yearly (6) in order of bar
''' length. Invalid (-100) lies far below the range, and All (255) still fits a byte.
''' </summary>
<Guid("CCD0D800-1DA0-4DE5-944B-0486BB14D0BB")>
Public Enum enuPeriodicity
	enuPeriodInvalid = -100
	enuPeriodPointAndFigure = -6
	enuPeriodRenko = -5
	enuPeriodKagi = -4
	enuPeriodThreeLineBreak = -3
	enuPeriodRange = -2
	enuPeriodVolume = -1
	enuPeriodTicks = 0
	enuPeriodMinutes = 1
	enuPeriodDaily = 2
	enuPeriodWeekly = 3
	enuPeriodMonthly = 4
	enuPeriodQuarterly = 5
	enuPeriodYearly = 6
	enuPeriodAll = 255
End Enum

'PitchFork
<Guid("82D28DD0-417F-49E9-87C6-A1738A2300C7")>
Public Enum enuPitchforkProp
	enuLinePropLineWidth = 0
	enuLinePropLineColor
	enuLinePropLinetyle

	' Internal usage only -- for Peak/Valley Fan the tag TAG_LINE_DATE1 and TAG_LINE_PRICE1 are the date and price of the center line at the time of pivot selection
	enuLinePropDate1
	enuLinePropDate2
	enuLinePropDate3
	enuLinePropPrice1
	enuLinePropPrice2
	enuLinePropPrice3

	' Binds the line to the data by symbol and period
	enuLinePropTag
End Enum

''' <exclude />
<ComVisible(True), Guid("3A2AA077-45C6-49F6-AEDC-B46156773D2F")>
Public Enum enuPivotPointType
	''' <exclude />
	enuPeak = 0

	''' <exclude />
	enuValley

	''' <exclude />
	enuAny
End Enum


<Guid("84909701-481B-4512-95D0-43F2177F2EAB")>
Public Enum enuPlaceOrderResult
	''' <summary>
	''' Success takes 0 by position, so a zero-initialized result reads as Success. Unknown error is
	''' 1 and NotUpTick is 6.
	''' </summary>
	enuPlaceOrderResultSuccess
	enuPlaceOrderResultUnknownError
	enuPlaceOrderResultUnknownSymbol
	enuPlaceOrderResultNotEnoughMoney
	enuPlaceOrderResultInvalidOrder
	enuPlaceOrderResultCantShort
	enuPlaceOrderResultNotUpTick

	''' <exclude /> Rejected Order
	enuPlaceOrderResultRejected

	' Right after an order was placed, none of the order details are known.
	' State moves to 'Working' very quickly, in most cases before VT can ever verify it.
	enuPlaceOrderResultPendingSubmit
	''' <summary>
	''' Rejected is 7 and PendingSubmit is 8, followed by PendingCancel at 9 and PreSubmitted at 10.
	''' </summary>
	enuPlaceOrderResultPendingCancel
	enuPlaceOrderResultPreSubmitted
End Enum
<ComVisible(True), Guid("72EE7FBD-148E-4073-A1F7-55D19669A4E6")>
Public Enum enuPlotScale
	enuPlotScaleCustom = 0
	enuPlotScalePrice = 1
	enuPlotScaleVolume = 2
End Enum
<ComVisible(True), Guid("D08F8E98-32E2-46B6-AE9C-1F1A4035AD71")>
Public Enum enuPlotType
	enuPlotTypeNone = 0
	enuPlotTypeSystem = 1
	enuPlotTypeIndicator = 2
	enuPlotTypeFilter = 3
	enuPlotTypeStops = 4
	enuPlotTypePatterns = 5
	enuPlotTypeTradePlans = 6
    enuPlotTypeMeasurement = 7
    ''' <summary>
    ''' NumPlotTypes takes 8 by following Measurement (7). It equals the number of types 0 through 7
    ''' only while it stays last.
    ''' </summary>
    enuNumPlotTypes '=8
End Enum

''' <exclude/>
<ComVisible(True), Guid("B64C6BE8-51F8-44D7-97B2-271F7AFB1B42")>
Public Enum enuPortSimCompareField
	''' <summary>
	''' None and Start share 0, so the two compare equal and converting 0 to text yields a single
	''' name for both.
	''' </summary>
	enuNone = 0
	''' <summary>
	''' LongShort is 1 and Strategy is 16, so End is also 16 and Start through End spans 0 through
	''' 16.
	''' </summary>
	enuStart = 0
	enuLongShort
	enuSymbol
	enuExchange
	enuAdvisor
	enuBTHR
	enuBTAPR
	enuBTNumLongs
	enuBTNumShorts
	enuBTNumTrades
	enuBTNumProfitableLongs
	enuBTNumProfitableShorts
	enuBTNumProfitableTrades
	enuBTNetProfit
	enuBTAvgProfitPerTrade
	enuBTNumDaysInTrade
	enuStrategy
	''' <exclude/>
	enuEnd = enuStrategy
End Enum

<ComVisible(True), Guid("A2F6DEAD-9055-4E91-AECC-C20F3F3E0759")>
Public Enum enuPositionUnit
	enuDollars = 0
	enuShares
End Enum


''' <exclude/>
<ComVisible(True), Guid("3DCD2A26-DD08-40EB-B7AA-BEB7EF57B1EB")>
Public Enum enuPrice
	''' <summary>
	''' Zero is not a member, so a zero default is neither Invalid nor a price field.
	''' </summary>
	enuInvalid = -1
	enuOpen = 1
	enuHigh = 2
	enuLow = 3
	enuClose = 4
	enuVolume = 5
	' Optional OpenInterest
	enuOpenInterest = 6
End Enum


<ComVisible(True), Guid("558B329B-A2C8-459A-BF92-A293AD371C3C")>
Public Enum enuPriceScalePosition
	enuPriceScaleRight = 0
	enuPriceScaleLeft
End Enum

<ComVisible(True), Guid("7488DA78-7C94-4D58-9A98-B4AE4E79593F")>
Public Enum enuPriceUnit

	enuPriceUnitNone = 0

	''' <exclude /> Average True Range (Welles Wilder)
	enuPriceUnitATR = 1

	''' <exclude /> Absolute Percent
	enuPriceUnitPercent = 2

	enuPriceUnitPoints = 3
End Enum

<ComVisible(True), Guid("285B127A-1175-464E-97E4-997788B36230")>
Public Enum enuPriority
	enuPriorityHigh = 0
	enuPriorityNormal
	enuPriorityLow
	enuPrioritySystem
End Enum

<ComVisible(True), Guid("F6672886-5D91-4C66-B7F0-26D369F94FF4")>
Public Enum enuProcessRequire
	'
	'ALLOWED!!!
	'
	None = 0
	''' <summary>
	''' The first group holds single bits, 1, 2, 4 and 8, that combine with Or.
	''' </summary>
	NotInDataEvent = 1
	NotInAnalysisEvent = 2
	SameProfile = 4
	SameMode = 8
	''' <summary>
	''' ALL is 15, covering only the first group. The interrupt flags 16 through 128 and the queue
	''' flag 256 must be added separately.
	''' </summary>
	ALL = NotInDataEvent Or NotInAnalysisEvent Or SameProfile Or SameMode
	'
	'INTERRUPTS!!! AND NEES TO BE SET IN COMBINATION WITH ONE OR MORE OTHERS
	'
	AllowDuringExiting = 16
	AllowOnlyOnce = 32
	EmptyCallstack = 64
	NoUserInteraction = 128

	''' <summary>
	''' 256 belongs to neither group and is not part of ALL.
	''' </summary>
	AlwaysRunThroughTheQueue = 256
End Enum

''' <summary>
''' Zero is EOD, so a zero-initialized mode is EOD, not Invalid.
''' </summary>
<ComVisible(True), Guid("964429C0-15C3-41A0-862B-90C896FFF39C")>
Public Enum enuProfileMode
	enuInvalid = -1
	enuEOD = 0
	enuRT
	enuTest
End Enum

''' <summary>
''' Zero is Stocks, so a zero-initialized type is Stocks, not Invalid.
''' </summary>
<ComVisible(True), Guid("2903BABB-AF22-41C7-8B9D-F97B6FE89A73")>
Public Enum enuProfileType
	enuInvalid = -1
	enuStocks = 0
	enuFutures
	enuFunds
End Enum

<ComVisible(True), Guid("649322AF-8083-4302-993D-44E64E439154")>
Public Enum enuRTStartup
	enuAlways = 0
	enuRTProfile
	enuManual
End Enum

''' <summary>
''' Fields run 1 through 22, ending at AskTime. Zero is not a member.
''' </summary>
<ComVisible(True), Guid("74FB28EC-F783-4B0F-B7C6-3436D7A9CEE8")>
Public Enum enuRTStatistic
	enuRTOpen = 1
	enuRTHigh
	enuRTLow
	enuRTLast
	enuRTPrevClose
	enuRTBid
	enuRTAsk
	enuRTVolume
	enuRTOpenInt
	enuRTTradeSize
	enuRTBidSize
	enuRTAskSize
	enuRTBidExchange
	enuRTAskExchange
	enuRTTradeTime
	enuRT52WeekHigh
	enuRT52WeekLow
	enuRTNet
	enuRTNetPct
	enuRTBidIndicator
	enuRTBidTime
	enuRTAskTime
End Enum

<ComVisible(True), Guid("546AB063-59A1-4FCF-B2F8-A71FC355702C")>
Public Enum enuRTStatusCode
	enuRTFailure = -1
	enuRTNotInitialized = 0
	enuRTSuccess = 1
	''' <summary>
	''' Only 1 is Success. ServerClosed (2) through Reconnecting (14) are also positive, so a value
	''' &gt; 0 does not mean success.
	''' </summary>
	enuRTServerClosed
	enuRTLogoff
	enuRTLogonFailed
	enuRTLogonOK
	enuRTMaxConnectionsReached
	enuRTUserNotFound
	enuRTPasswordNotFound
	enuRTSymbolNotFound
	enuRTTimeout
	enuRTConnectFailed
	enuRTInitializePending
	enuRTDisconnected
	enuRTReconnecting

End Enum

''' <summary>
''' All is 3, both flags set.
''' </summary>
<ComVisible(True), Guid("71B908E6-E460-4827-839E-AC1DD4D9C158")>
Public Enum enuRecalcChart
	enuRecalcChartSystemPlot = 1
	enuRecalcChartRefresh = 2
	enuRecalcChartAll = enuRecalcChartSystemPlot Or enuRecalcChartRefresh
End Enum
<ComVisible(True), Guid("DA1D0C53-1B6D-468A-9E81-EB392807B992")>
Public Enum enuReleaseType
	ALPHARELEASE
	BETARELEASE
	AUTOBUILD
	PRERELEASE
	OFFICIALRELEASE
End Enum

<ComVisible(True), Guid("DC488D37-6AE8-47C0-BF59-C1275D7B29C6")>
Public Enum enuReportTypes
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

	'Portfolio Reports
	enuPortfolioAccountSummary = 11
	enuPortfolioOrdersPending = 12
	enuPortfolioOpenPositions = 13
	enuPortfolioClosedPositions = 14
	enuPortfolioTransactionHistory = 15
	enuPortfolioScheduleD = 16
	enuPortfolioEquity = 17

	' Trade Report
	enuTradeReport = 18

	' TradeStatsReport
	enuTradesStatsReport = 19

	'Consensus Report
	enuConsensusReport = 20

	' Pattern Report
	enuPatternReport = 21
End Enum



<ComVisible(True), Guid("CA8AC946-C015-4EDB-9004-CBF42A66054F")>
Public Enum enuScanList
	enuScanListAll = 0
	enuScanListCurrent
	enuScanListMySymbols
	enuScanListSpecific
	enuScanListFocusList
End Enum

<ComVisible(True), Guid("8E4B832D-51AB-4a82-AB63-0C04B6816AF3")>
Public Enum enuSeasonalityFloatingPeriod
	enuYearly
	enuQuarterly
	enuMonthly
	enuWeekly
	enuDaily
End Enum
<ComVisible(True), Guid("1BF54E63-5350-4b0c-9B9E-08E71C08A32B")>
Public Enum enuSeasonalityPeriodicity
	enuSeasonalityQuarterly
	enuSeasonalityMonthly
	enuSeasonalityWeekOfYear
	enuSeasonalityWeekOfQuarter
	enuSeasonalityDayOfMonth
	enuSeasonalityDayOfWeek
	enuSeasonalityHourOfWeek
	enuSeasonalityHourOfDay
End Enum
''' <summary>
''' All is 65535, which sets the low sixteen bits. It therefore contains Quotes (1), Intraday (2),
''' Historical (4) and any future flag below 65536.
''' </summary>
<ComVisible(True), Guid("0974EB91-2271-4714-9CA9-5668EDB34820")>
Public Enum enuService
	enuServiceQuotes = 1
	enuServiceIntraday = 2
	enuServiceHistorical = 4
	enuServiceAll = 65535
End Enum
''' <summary>
''' Both is 0 here and not SigLong Or SigShort, so testing Both with And SigLong gives 0.
''' enuTradeTypes uses 3 for Both instead.
''' </summary>
<ComVisible(True), Guid("6D92376A-32D4-4754-B165-4593031C6202")>
Public Enum enuSignalAlertDirections
	Both = 0
	SigLong = 1
	SigShort = 2
End Enum

'---------------------------------------------------------------------------------------------------
' Types of signals that can be generated by Systems
'---------------------------------------------------------------------------------------------------
<ComVisible(True), Guid("CB15B95E-EE73-4C64-B578-CCA4F75AE13C")>
Public Enum enuSignals
	' Buy Sell Signals
	enuSignalsNone = 0
	''' <summary>
	''' Each signal is its own bit: Long 1, Short 2, Exit 4, Reinforcing 512 and 1024, Pending 2048
	''' through 8192, Trading 16384 and 32768. A signal plus its trading flag, such as Long Or
	''' TradingLong, is 16385.
	''' </summary>
	enuSignalsLong = 1
	enuSignalsShort = 2
	enuSignalsExit = 4
	' Reinforcing Signal
	enuSignalsReinforcingLong = 512
	enuSignalsReinforcingShort = 1024

	' Trading Signals
	enuSignalsTradingLong = 16384
	enuSignalsTradingShort = 32768
	''' <summary>
	''' The pending codes are declared after the trading ones but are numerically lower. Exit is
	''' 2048, Long 4096 and Short 8192.
	''' </summary>
	enuSignalsPendingLong = 4096
	enuSignalsPendingShort = 8192
	enuSignalsPendingExit = 2048
End Enum

''' <exclude />
<ComVisible(True), Guid("1390F904-5D6A-41E2-A7A6-713B597BE9BC")>
Public Enum enuSimulationPeriod
	''' <exclude/>
	enuBackTest

	''' <exclude/>
	enuForwardTest

	''' <exclude/>
	enuBoth

	''' <exclude/>
	enuDateRange
End Enum

<ComVisible(True), Guid("20980A71-CC69-4AD5-919B-2FFF91329C86")>
Public Enum enuSortType
	enuDataSingle
	enuDataInteger
	enuDataString
End Enum

Public Enum enuSpreadOperation
	None
	Addition
	SubtractionAB
	SubtractionBA
	Multiplication
	DivisionAB
	DivisionBA
End Enum
''' <exclude/>
<ComVisible(True), Guid("9141D99E-0E96-4605-B59E-2A6BF5C88600")>
Public Enum enuStops
	enuStopReversing = 16
	enuStopSystemDefined = 32
	enuStopFixedLoss = 48
	enuStopLossPivot = 64
	enuStopInactivity = 80
	enuStopFixedProfit = 96
	enuStopProfitPivot = 112
	enuStopProfitTrail = 128
	enuStopBreakEven = 144
	enuStopTrailPivot = 224
	enuStopNextPivot = 240
	enuStopMovAvgXOver = 256
	enuStop2MovAvgXOver = 272
	enuStopEights = 304
	enuStopUserDefined = 320
	enuStopNBar = 336
	enuStopTimeBoundary = 352
	enuStopOptionExpiration = 368
	enuStopPositionFixedLoss = 384
	enuStopPositionFixedProfit = 400
	enuStopPositionTrailing = 416
	enuStopTRADEPLAN = 432
	enuStopGENERATED = 448
	enuStopEndOfData = 496
End Enum

<ComVisible(True), Guid("CFFAB309-3CA4-4AE0-ACDE-E6C38754B167")>
Public Enum enuStrategyExitType
	enuAny = 0
	enuMechanical
	enuNextPivotPoint
End Enum

<ComVisible(True), Guid("9B21048B-9B7C-45B0-A4AA-1FA71AB44B99")>
Public Enum enuStrategyOptimizationType
	enuAny = 0
	enuNonOptimized
	enuOptimized
End Enum

Public Enum enuSymPairRatioMethod
	PriceRatio = 0
	BetaRatio
	Division
	ATRRatio
	SDRRatio
End Enum

''' <summary>
''' Classes are bits 1 through 8. Invalid is 0, meaning no bit set, which is also the default value.
''' </summary>
<ComVisible(True), Guid("66273D3D-B999-4A6D-8B68-B2895AC1087B")>
Public Enum enuSymbolClass
	enuInvalid = 0
	enuDefault = 1
	enuGroup = 2
	enuETF = 4
	enuOptionable = 8
End Enum

''' <summary>
''' Commands are single bits and combine with Or. For example, Analyze Or RunStrategies is 96.
''' </summary>
<ComVisible(True), Guid("EFB5AA7C-F0E4-4A3D-B0A0-D07EBB6AAFA9")>
Public Enum enuSymbolCommand
	''' <exclude /> this is used by autotrader mode when trolling for fresh commands, it processes the command only if the corresponding symbol exists in SmartCharts
	enuSymbolOnlyProcessIfExistingAsChart = 1
	enuInterpretSymbolAsCommand = 2
	enuSymbolCopyDataFields = 4
	enuSymbolDownloadDataOnDemand = 8
	enuSymbolDownloadDataForced = 16
	enuSymbolAnalyze = 32
	enuSymbolRunStrategies = 64
	enuSymbolRunPatterns = 128
	enuSymbolAnalyzeForceBT = 256
	enuSymbolAnalyzeAsNeeded = 512
	enuSymbolCacheData = 1024
	enuSymbolCalculateIndicatorColumns = 2048
	enuSymbolCalculateEasyColumns = 4096
	enuSymbolUpdateOptionChain = 8192
	enuSymbolUpdateOptionModeledData = 16384
End Enum

<ComVisible(True), Guid("6CE3EF6A-D013-40B9-96DD-6F2F1D553FAA")>
Public Enum enuSymbolSource
	enuPortfolio = 0
	enuSymbolList = 1
	enuSymbol = 2
End Enum


<ComVisible(True), Guid("96DD2ED7-9E0A-4A07-A21D-FF0D32C02405")>
Public Enum enuSymbolTestPriority
	enuPriorityChart = 0
	enuPriorityManualTest = 1
	enuPriorityTrain = 2

	enuPriorityBulkChartPendingSignal = 3
	enuPriorityBulkChartOpenTrade = 4

	enuPriorityBulkPendingSignal = 5
	enuPriorityBulkOpenTrade = 6

	enuPriorityBulkChartNoPendingSignal = 7

	enuPriorityBulkNewSignal = 8

	enuPriorityBulk = 9
End Enum

<ComVisible(True), Guid("11B47074-446F-470B-BDC6-A50748B686BC")>
Public Enum enuSymbolType

	'----------------------------------------------------------------------------
	' LOCAL TRADING VEHICLES	x1xxx
	'----------------------------------------------------------------------------
	enuSymbolTypeInvalid = -1

	''' <summary>
	''' Codes run 1 through 14 with no gap, and 0 is not a member.
	''' </summary>
	enuSymbolTypeStock = 1
	enuSymbolTypeGroup = 2
	enuSymbolTypeIndex = 3
	enuSymbolTypeStockSpread = 4

	enuSymbolTypeCommodity = 5
	enuSymbolTypeFuture = 6
	enuSymbolTypeFutureSpread = 7

	enuSymbolTypeFund = 8
	enuSymbolTypeComposite = 9

	'----------------------------------------------------------------------------
	' DERIVATIVE TRADING VEHICLE		x2xxx
	'----------------------------------------------------------------------------
	enuSymbolTypeOption = 10
	enuSymbolTypeForex = 11
	enuSymbolTypeForexBase = 12

	' Internal
	enuSymbolTypeOptionableEquity = 13
	enuSymbolTypeOptionableEquityV2 = 14

	' these are used only to address the chart for
	' historic data. If and when they are kept,
	' those symbol types will be created here
End Enum

<ComVisible(True), Guid("C2FA1E2E-6091-43BB-BC1A-345B80D7B867")>
Public Enum enuSystemClass
	''' <exclude/>
	enuSystemClassOscillator = 0
	''' <exclude/>
	enuSystemClassMovingAverage = 1
	''' <exclude/>
	enuSystemClassTrend = 2
	''' <exclude/>
	enuSystemClassPattern = 3
	''' <exclude/>
	enuSystemClassDivergence = 4
End Enum
<ComVisible(True), Guid("BF52F3F2-83C6-42AD-A0A5-0CCD893E6A48")>
Public Enum enuSystemPalette
	enuSystemPaletteGreen = 0
	enuSystemPaletteBrightPurple
	enuSystemPaletteDarkRed
	enuSystemPaletteDarkGrey
	enuSystemPaletteBrightRed
	enuSystemPaletteWhite
	enuSystemPaletteBlue
End Enum

<ComVisible(True), Guid("0720D7C6-6695-4FA8-B2A8-7E5D4CD5EB0B")>
Public Enum enuSystemPlotType
	''' <exclude/>
	enuSystemPlotTypeNone = -1
	''' <exclude/>
	enuSystemPlotTypeFull = 0
	''' <exclude/>
	enuSystemPlotTypeAnnotation = 1
	''' <exclude/>
	enuSystemPlotTypeBoth = 2
End Enum

<ComVisible(True), Guid("FF57E13F-8918-4221-A44E-11A9E94E2AE6")>
Public Enum enuSystemSignalsMethod
	enuSystemSignalsMethodOFF = 0
	enuSystemSignalsMethodANY = 1
	enuSystemSignalsMethodALL = 2
	enuSystemSignalsMethodPERCENT = 3
End Enum
<ComVisible(True), Guid("9BDC8099-9ADA-44DF-914B-36CC08747D63")>
Public Enum enuTargetMethod
	enuTargetFibonacci = 0
	enuTargetTirone = 1
	enuTargeFibExtensions = 2
	enuTargetCustom = 3
End Enum
<ComVisible(True), Guid("9ED91DC1-5B76-407F-87D3-B0B27783BDFC")>
Public Enum enuTargetMode
	enuNone = 0
	enuLong = 1
	enuShort = 2
	enuAuto = 3
End Enum
<ComVisible(True), Guid("748B3CA7-47A9-4970-81A0-8CC82224FE80")>
Public Enum enuTerm
	''' <summary>
	''' Zero is Short, so a zero default means the short term.
	''' </summary>
	enuTermNone = -1
	enuTermShort = 0
	enuTermMedium = 1
	enuTermLong = 2
End Enum
<ComVisible(True), Guid("A8412E4F-3B66-410A-B326-FB8A1DD8C547")>
Public Enum enuTestPeriodType
	''' <exclude/>
	enuTestPeriodTypeFloating
	''' <exclude/>
	enuTestPeriodTypeFixed
End Enum
<ComVisible(True), Guid("D48B118A-9329-43D8-A2D9-11DA54C0BBAF")>
Public Enum enuTextAlign
	''' <summary>
	''' Values mirror the Win32 SetTextAlign flags, so Left, Top and NoUpdateCP are all 0. Center is
	''' 6, which is Right (2) Or 4. A test like (x And Right) &lt;&gt; 0 is therefore also true for
	''' Center, so mask with 6 and compare for equality instead.
	''' </summary>
	enuTextAlignLeft = 0
	enuTextAlignRight = 2
	enuTextAlignCenter = 6
	enuTextAlignTop = 0
	enuTextAlignBottom = 8
	''' <summary>
	''' BaseLine is 24, which is Bottom (8) Or 16, so (x And Bottom) &lt;&gt; 0 is true for BaseLine
	''' as well.
	''' </summary>
	enuTextAlignBaseLine = 24
	enuTextAlignNoUpdateCP = 0
	enuTextAlignUpdateCP = 1
End Enum

<ComVisible(True), Guid("74F49247-F710-4774-BFE5-8BEAFAF51FC9")>
Public Enum enuTextFormat
	''' <summary>
	''' Values mirror the Win32 DrawText flags and several names share a value: LeftTop, Left and
	''' Top are all 0, LeftBottom and Bottom are 8. RightBottom is 10, which is Right (2) Or Bottom
	''' (8).
	''' </summary>
	enuTextFormatLeftTop = 0
	enuTextFormatLeftBottom = 8

	' DT_BOTTOM Constants (check font family expectations on DrawText and GetTextExtentPoint32)
	enuTextFormatLeft = 0
	enuTextFormatTop = 0

	enuTextFormatRightTop = 2
	enuTextFormatRightBottom = 10

	' DT_BOTTOM Constants (check font family expectations on DrawText and GetTextExtentPoint32)
	enuTextFormatRight = 2
	''' <summary>
	''' DrawText applies Bottom (8) and VCenter (4) only together with SingleLine (32). Without it
	''' the text stays at the top.
	''' </summary>
	enuTextFormatBottom = 8

	enuTextFormatHCenter = 1
	enuTextFormatVCenter = 4
	''' <summary>
	''' Center is 5, which is HCenter (1) Or VCenter (4).
	''' </summary>
	enuTextFormatCenter = 5

	enuTextFormatWordBreak = 16
	enuTextFormatSingleLine = 32
	enuTextFormatExpandTabs = 64
	enuTextFormatTabStop = 128
	enuTextFormatNoClip = 256
	enuTextFormatExternalLeading = 512
	enuTextFormatCalcRect = 1024
	enuTextFormatNoPrefix = 2048
	enuTextFormatPathEllipsis = 16384

	enuTextFormatEndEllipsis = 32768

	enuTextFormatWordEllipsis = 262144
End Enum

<ComVisible(True), Guid("B69C0A39-E305-4176-A81E-77C455700898")>
Public Enum enuTrackType
	enuTrackTypeVote = 0
	enuTrackTypeSystem
	enuTrackTypeFilter
End Enum
<Guid("D7AD526B-B0EE-431F-8B41-C551EF35B203")>
Public Enum enuTradeTypes
	''' <summary>
	''' Both is 3, the union of Shorts (1) and Longs (2), so a bit test for either side matches it.
	''' </summary>
	enuShorts = 1
	enuLongs = 2
	enuBoth = enuShorts Or enuLongs
End Enum

<ComVisible(True), Guid("46068241-0771-48E7-BF7B-60AAB8294E3B")>
Public Enum enuTradingSession
	''' <summary>
	''' Invalid is 0, so a zero-initialized session is Invalid. PreMarket is 2 and PostMarket 3.
	''' </summary>
	enuInvalid = 0
	enuRTH = 1 'Regular Trading Hours
	enuPreMarket
	enuPostMarket
End Enum

''' <summary>
''' Codes start at 100, so Style is 100, Width 101, Color 102, Date1 103, Date2 104, Price1 105,
''' Price2 106 and Tag 107. The enuPitchforkProp members with the same names have other numbers and
''' another order: Width 0, Color 1, Linetyle 2, Tag 9. Convert by name, never by value.
''' </summary>
<ComVisible(True), Guid("A18584E4-483C-4B86-98D3-3BE303814591")>
Public Enum enuTrendlineProp As Short

	''' <exclude />
	enuLinePropStyle = 100
	''' <exclude />
	enuLinePropWidth
	''' <exclude />
	enuLinePropColor


	' Absolute Date
	''' <exclude />
	enuLinePropDate1
	''' <exclude/>
	enuLinePropDate2

	''' <exclude/>
	enuLinePropPrice1
	''' <exclude/>
	enuLinePropPrice2

	' Binds the line to the data by symbol and period
	enuLinePropTag
	
	''' <summary>
	''' Alert is 108 and AlertEnabled is 109.
	''' </summary>
	enuLinePropAlert
	enuLinePropAlertEnabled

	''' <summary>
	''' GraphPoints is 110.
	''' </summary>
	enuGraphPoints
	
	''' <summary>
	''' InRange is 111, the highest code.
	''' </summary>
	enuInRange
End Enum

<Guid("D70FD3F7-6714-42BF-929A-CB603731BBA1")>
Public Enum enuUnitType
	''' <summary>
	''' Zero is not a member, so a zero default matches no unit.
	''' </summary>
	enuUnitPrice = 1
	enuUnitReturn = 2
End Enum
