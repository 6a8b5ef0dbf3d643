''' <summary>
''' Public enumerations shared across the program, each tagged with a fixed GUID so its identity
''' stays the same when exposed through COM. Many are plain sequential codes starting at 0, 1 or -1.
''' Others (enuSignals, enuService, enuSymbolCommand, enuSymbolClass) use power-of-two values, so
''' members combine with Or and are tested with And. Some enums repeat a value for an alias or a
''' range marker. Names such as enuAny, enuInvalid and enuBoth appear in more than one enum with
''' different values, so references must carry the enum name.
''' </summary>
<Runtime.InteropServices.Guid("2FF51C13-6081-4033-92A4-D01FB92232B6")> Public Enum enuTerm
	''' <summary>
	''' Short follows -1 and so takes 0, making None the only negative value and a zero-initialised
	''' variable read as enuTermShort.
	''' </summary>
	enuTermNone = -1
	enuTermShort
	enuTermMedium
	enuTermLong
End Enum

<Runtime.InteropServices.Guid("C5BBED11-067B-42D3-8BB4-D8F070F85A9C")> Public Enum enuRecalcChart
	enuRecalcChartSystemPlot = 1
	enuRecalcChartRefresh = 2
	''' <summary>
	''' All is 3, which equals SystemPlot (1) Or Refresh (2), so an And test against either flag
	''' also matches All.
	''' </summary>
	enuRecalcChartAll = 3
End Enum
<Runtime.InteropServices.Guid("A0220D23-1FBB-4BD1-B956-E50A79EA22B9")> Public Enum enuTextAlign
	''' <summary>
	''' Horizontal, vertical and update choices are combined with Or; Left, Top and NoUpdateCP are
	''' all 0, so they apply when no other bit of their group is set and cannot be detected with
	''' And.
	''' </summary>
	enuTextAlignLeft = 0
	enuTextAlignRight = 2
	enuTextAlignCenter = 6
	enuTextAlignTop = 0
	enuTextAlignBottom = 8
	''' <summary>
	''' BaseLine (24) contains the bit of Bottom (8), so an And test against Bottom alone cannot
	''' tell the two apart.
	''' </summary>
	enuTextAlignBaseLine = 24
	enuTextAlignNoUpdateCP = 0
	enuTextAlignUpdateCP = 1
End Enum
<Runtime.InteropServices.Guid("E6623C5F-ACFD-4594-8B77-F2088420B344")> Public Enum enuTextFormat
	enuTextFormatTop = 0
	enuTextFormatLeft = 0
	''' <summary>
	''' Center is 5, which is VCenter (4) Or HCenter (1), so it carries both of those bits rather
	''' than a single bit of its own.
	''' </summary>
	enuTextFormatCenter = 5
	enuTextFormatRight = 2
	enuTextFormatVCenter = 4
	enuTextFormatBottom = 8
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
	''' <summary>
	''' These composites are evaluated from the members above: LeftTop is 0 Or 0 = 0 and RightBottom
	''' is 8 Or 2 = 10.
	''' </summary>
	enuTextFormatLeftTop = enuTextFormatTop Or enuTextFormatLeft
	enuTextFormatLeftBottom = enuTextFormatBottom Or enuTextFormatLeft
	enuTextFormatRightTop = enuTextFormatTop Or enuTextFormatRight
	enuTextFormatRightBottom = enuTextFormatBottom Or enuTextFormatRight
	enuTextFormatHCenter = 1
End Enum
<Runtime.InteropServices.Guid("F7888B76-8F65-47C1-9407-C4F5B634C409")> Public Enum enuSymbolType
	''' <summary>
	''' No member has the value 0: Invalid is -1 and the types run from Stock = 1 to
	''' OptionableEquity = 13, so a zero-initialised variable matches no member.
	''' </summary>
	enuSymbolTypeInvalid = - 1
	enuSymbolTypeStock = 1
	enuSymbolTypeGroup
	enuSymbolTypeIndex
	enuSymbolTypeStockSpread
	enuSymbolTypeCommodity
	enuSymbolTypeFuture
	enuSymbolTypeFutureSpread
	enuSymbolTypeFund
	enuSymbolTypeComposite
	enuSymbolTypeOption
	enuSymbolTypeForex
	enuSymbolTypeForexBase
	enuSymbolTypeOptionableEquity
End Enum
<Runtime.InteropServices.Guid("80D424C7-98D0-4847-9EC1-C6C7334253B7")> Public Enum enumVBAScriptType
	enuInvalid = 0
	enuIndicator
	''' <summary>
	''' StartEnum repeats Indicator's value 1, and EndEnum repeats SetupFunc's value 13. The
	''' inclusive range StartEnum to EndEnum therefore spans every script type from Indicator
	''' through SetupFunc, while Invalid (0) and Any (14, next after EndEnum) fall outside it.
	''' </summary>
	enuStartEnum = 1
	enuSystem
	enuStop
	enuFloatFunc
	enuBoolFunc
	enuTechFormula
	enuColorChartsFunc
	enuNamedFormulas
	enuOmniPilot
	enuFilter
	enuTradePlans
	enuMeasurement
	enuSetupFunc
	enuEndEnum = 13
	enuAny
End Enum
<Runtime.InteropServices.Guid("2EF23541-B475-4BEA-8938-0AE02565828B")> Public Enum enuSystemPlotType
	enuSystemPlotTypeNone = - 1
	enuSystemPlotTypeFull
	enuSystemPlotTypeAnnotation
	''' <summary>
	''' Both is 2, the next sequential value, not Full Or Annotation (0 Or 1 = 1), so these codes
	''' are not flags.
	''' </summary>
	enuSystemPlotTypeBoth
End Enum
<Runtime.InteropServices.Guid("1445058A-7553-4D03-B52B-C714786C0BD0")> Public Enum enuSignals
	''' <summary>
	''' Members after None are distinct powers of two (1, 2, 4, then 512 to 32768), so one value can
	''' hold several signals; for example PendingLong Or TradingLong = 4096 Or 16384 = 20480, and
	''' And with 4096 recovers the pending bit.
	''' </summary>
	enuSignalsNone
	enuSignalsLong
	enuSignalsShort
	enuSignalsExit = 4
	enuSignalsReinforcingLong = 512
	enuSignalsReinforcingShort = 1024
	enuSignalsTradingLong = 16384
	enuSignalsTradingShort = 32768
	enuSignalsPendingLong = 4096
	enuSignalsPendingShort = 8192
	enuSignalsPendingExit = 2048
End Enum
<Runtime.InteropServices.Guid("67C0964F-4BCC-44FE-9ED7-5D6978FCA50A")> Public Enum enuStops
	''' <summary>
	''' Every value is a multiple of 16, leaving the low four bits zero. The codes are not
	''' independent bits, though: FixedLoss (48) equals Reversing (16) Or SystemDefined (32), so
	''' only an equality test tells them apart.
	''' </summary>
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
<Runtime.InteropServices.Guid("7B4B859A-BD5F-4277-B2B8-3FA7341E228D")> Public Enum enuTargetMethod
	enuTargetFibonacci
	enuTargetTirone
	enuTargeFibExtensions
	enuTargetCustom
End Enum
<Runtime.InteropServices.Guid("803BC57F-56F6-4B25-B401-334ABE8B8F9B")> Public Enum enuService
	enuServiceQuotes = 1
	enuServiceIntraday = 2
	enuServiceHistorical = 4
	''' <summary>
	''' All is 65535, with all 16 low bits set, so an And with it keeps Quotes (1), Intraday (2) and
	''' Historical (4) alike.
	''' </summary>
	enuServiceAll = 65535
End Enum
<Runtime.InteropServices.Guid("CE18A38D-184A-4F9B-8BE9-223F75C4BDB3")> Public Enum enuTrackType
	enuTrackTypeVote
	enuTrackTypeSystem
	enuTrackTypeFilter
End Enum
<Runtime.InteropServices.Guid("7BCFBEF4-9F66-41C8-B9F3-A254FAB1EA54")> Public Enum enuVBACompileProject
	''' <summary>
	''' These are sequential codes from 0 to 16, not flags: All (1) Or AllUserDefined (2) gives 3,
	''' which is AllUserDefinedGlobal.
	''' </summary>
	enuCompileInvalid = 0
	enuCompileAll
	enuCompileAllUserDefined
	enuCompileAllUserDefinedGlobal
	enuCompileAllLists
	enuCompileAllStrategies
	enuCompileAllColorCharts
	enuCompileAllTradePlans
	enuCompileAllSetups
	enuCompileGlobal
	enuCompileOuterloop
	enuCompileUserDefined
	enuCompileLists
	enuCompileStrategies
	enuCompileColorCharts
	enuCompileTradePlans
	enuCompileSetups
End Enum
<Runtime.InteropServices.Guid("901EDD1F-C3F8-45E1-90C5-F2E2CDFB591C")> Public Enum enuSystemClass
	enuSystemClassOscillator
	enuSystemClassMovingAverage
	enuSystemClassTrend
	enuSystemClassPattern
	enuSystemClassDivergence
End Enum
<Runtime.InteropServices.Guid("D607053C-D5FC-4B2C-AAB9-B748257384B4")> Public Enum enuSystemSignalsMethod
	enuSystemSignalsMethodOFF
	enuSystemSignalsMethodANY
	enuSystemSignalsMethodALL
	enuSystemSignalsMethodPERCENT
End Enum
<Runtime.InteropServices.Guid("42F9BE2C-B895-4B28-B351-991FA26253E0")> Public Enum enuVotingStrategy
	enuVotingStrategyClassicOT
	enuVotingStrategySystemsOnly
	enuVotingStrategyARM2R2
	enuVotingStrategyARM2R3
	enuVotingStrategyARM2R4
End Enum
<Runtime.InteropServices.Guid("4219E5A5-E5A8-49AB-BB56-7D1DCB66FDD5")> Public Enum enuSystemPalette
	enuSystemPaletteGreen
	enuSystemPaletteBrightPurple
	enuSystemPaletteDarkRed
	enuSystemPaletteDarkGrey
	enuSystemPaletteBrightRed
	enuSystemPaletteWhite
	enuSystemPaletteBlue
End Enum
<Runtime.InteropServices.Guid("2B0688A7-F3B9-4BF4-BC05-D93998454B71")> Public Enum enuTrendlineProp As Short
	''' <summary>
	''' Stored as Short and numbered from 100, so Style is 100, Width 101 and so on up to
	''' enuGraphPoints at 110; no member lies below 100.
	''' </summary>
	enuLinePropStyle = 100
	enuLinePropWidth
	enuLinePropColor
	enuLinePropDate1
	enuLinePropDate2
	enuLinePropPrice1
	enuLinePropPrice2
	enuLinePropTag
	enuLinePropAlert
	enuLinePropAlertEnabled
	enuGraphPoints
End Enum
<Runtime.InteropServices.Guid("123B1046-59A8-4749-84DC-C2EC6729E37E")> Public Enum enuSortType
	enuDataSingle
	enuDataInteger
	enuDataString
End Enum
<Runtime.InteropServices.Guid("371577FC-33CE-4909-AEA1-8315EE0951AA")> Public Enum enuStrategyExitType
	''' <summary>
	''' enuAny is 0 here and in enuStrategyOptimizationType but 14 in enumVBAScriptType, so the enum
	''' name must accompany it.
	''' </summary>
	enuAny
	enuMechanical
	enuNextPivotPoint
End Enum
<Runtime.InteropServices.Guid("3417FADD-68AF-460E-9318-8AFDF1010BF6")> Public Enum enuStrategyOptimizationType
	enuAny
	enuNonOptimized
	enuOptimized
End Enum
<Runtime.InteropServices.Guid("2288D33C-9F93-4F00-A349-30E6AD0C6749")> Public Enum enuSimulationPeriod
	enuBackTest
	enuForwardTest
	enuBoth
	enuDateRange
End Enum
<Runtime.InteropServices.Guid("1C278C53-4E79-4313-8CF1-F1D9C0E3CD43")> Public Enum enuTestPeriodType
	enuTestPeriodTypeFloating
	enuTestPeriodTypeFixed
End Enum
<Runtime.InteropServices.Guid("159464B1-900A-4243-B762-73A2AF4E2132")> Public Enum enuSymbolSource
	enuPortfolio
	enuSymbolList
	enuSymbol
End Enum
<Runtime.InteropServices.Guid("D005637F-83C7-45AB-ACE0-64A98F18505B")> Public Enum enuTradeTypes
	''' <summary>
	''' Numbering starts at 1, so Longs is 2 and Both is 3, the same as Shorts Or Longs; 0 is not a
	''' member.
	''' </summary>
	enuShorts = 1
	enuLongs
	enuBoth
End Enum
<Runtime.InteropServices.Guid("75FF8D96-6522-4601-B0A3-FC55B04B31DD")> Public Enum enuUnitType
	''' <summary>
	''' Starts at 1, so 0 is not a member.
	''' </summary>
	enuUnitPrice = 1
	enuUnitReturn
End Enum
<Runtime.InteropServices.Guid("CA137DEC-CB8B-4B26-AC5D-18EFF18F7731")> Public Enum enuScanList
	enuScanListAll
	enuScanListCurrent
	enuScanListMySymbols
	enuScanListSpecific
	enuScanListFocusList
End Enum
<Runtime.InteropServices.Guid("2A7D073F-BFFE-4F71-A991-A3F0B72C1C1D")> Public Enum enuSymbolCommand
	''' <summary>
	''' Each member is its own power of two from 1 to 16384, so a command value is an Or of the
	''' requested actions; for example Analyze Or RunStrategies = 32 Or 64 = 96.
	''' </summary>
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
<Runtime.InteropServices.Guid("7FD911F8-38C1-45C8-9BB5-60B8939ED36E")> Public Enum enuZOrder
	enuZOrderBack
	enuZOrderMiddle
	enuZOrderFront
	enuZOrderFrontFront
End Enum
<Runtime.InteropServices.Guid("6918798C-16A3-4242-8FBD-1E8ACA972DBB")> Public Enum enuReportTypes
	enuStrategyPerformanceDetail
	enuSymbolPerformanceDetail
	enuStrategyPerformanceSummary
	enuSymbolPerformanceSummary
	enuStrategyPortfolioSimulation
	enuSymbolPortfolioSimulation
	enuVoteLineSummary
	enuVoteLineReport
	enuSystemsSummary
	enuSystemsPerformance
	enuGARuleSummary
	enuPortfolioAccountSummary
	enuPortfolioOrdersPending
	enuPortfolioOpenPositions
	enuPortfolioClosedPositions
	enuPortfolioTransactionHistory
	enuPortfolioScheduleD
	enuPortfolioEquity
	enuTradeReport
	enuTradesStatsReport
	enuConsensusReport
End Enum
<Runtime.InteropServices.Guid("D423C662-58E4-4ec3-BB14-19CE1DA2AB89")> Public Enum enuTradingSession
	''' <summary>
	''' Invalid is 0, so a zero-initialised value reads as invalid; the three sessions follow as 1
	''' to 3.
	''' </summary>
	enuInvalid = 0
	enuRTH
	enuPreMarket
	enuPostMarket
End Enum
<Runtime.InteropServices.Guid("402733DD-0332-4570-A195-6F9EB18B1352")> Public Enum enumShutdownMethod
	enuFileExit
	enuExitOT
	enuUnload
	enuEnd
	enuExitProcess
	enuWMCLOSE
End Enum
<Runtime.InteropServices.Guid("4B779A07-3B39-4901-9CA7-15D292898BF8")> Public Enum enumRunType
	''' <summary>
	''' Starts at 1, making FullRun 2 and leaving 0 unnamed.
	''' </summary>
	enuPartialRun = 1
	enuFullRun
End Enum
<Runtime.InteropServices.Guid("BA08EC09-6A61-44B8-8E26-07E27C489E89")> Public Enum enumNotifyPriority
	enuLowest
	enuMedium
	''' <summary>
	''' Declared order gives Highest2 the value 2 and Highest1 the value 3, so a numeric comparison
	''' puts Highest1 above Highest2.
	''' </summary>
	enuHighest2
	enuHighest1
End Enum
<Runtime.InteropServices.Guid("60F9AF6B-9838-49b4-AF2A-0D71195AFED6")> Public Enum enuTargetMode
	enuNone
	enuLong
	enuShort
	enuAuto
End Enum
<Runtime.InteropServices.Guid("9CC2E6C2-519D-489D-B22D-10C555867891")> Public Enum enuSignalAlertDirections
	Both
	SigLong
	SigShort
End Enum
<Runtime.InteropServices.Guid("B61D1F4F-69EE-46C0-9078-791F8E9DC05A")> Public Enum enuSymbolTestPriority
    ''' <summary>
    ''' No values are written, so these run 0 to 9 in declared order, and reordering members changes
    ''' the stored numbers.
    ''' </summary>
    enuPriorityChart
    enuPriorityManualTest
    enuPriorityTrain
    enuPriorityBulkChartPendingSignal
    enuPriorityBulkChartOpenTrade
    enuPriorityBulkPendingSignal
    enuPriorityBulkOpenTrade
    enuPriorityBulkChartNoPendingSignal
    enuPriorityBulkNewSignal
    enuPriorityBulk
End Enum

<Runtime.InteropServices.Guid("8DD7ABE1-AE9E-4EFA-AA5F-7674C36F90D9")> Public Enum enuSymbolClass
	''' <summary>
	''' Default takes 1 implicitly, so Default, Group, ETF and Optionable occupy four separate bits
	''' (1, 2, 4, 8) that combine with Or; for example ETF Or Optionable = 12.
	''' </summary>
	enuInvalid = 0
	enuDefault
	enuGroup = 2
	enuETF = 4
	enuOptionable = 8
End Enum

''' <summary>
''' Unlike the enums above, this one has no Guid attribute.
''' </summary>
Public Enum enuSymPairRatioMethod
	PriceRatio = 0
	BetaRatio
	ATRRatio
	SDRRatio
End Enum
<Runtime.InteropServices.Guid("5F45AC92-16CE-46AE-9679-59BF40942AE1")> Public Enum enuReleaseType
	ALPHARELEASE = 0
	BETARELEASE
	AUTOBUILD
	PRERELEASE
	OFFICIALRELEASE
End Enum
Public Enum enuSpreadOperation
    ''' <summary>
    ''' Every value is written out, 0 to 6, so stored codes do not depend on member order; like
    ''' enuSymPairRatioMethod, this enum has no Guid attribute.
    ''' </summary>
    None = 0
    Addition = 1
    SubtractionAB = 2
    SubtractionBA = 3
    Multiplication = 4
    DivisionAB = 5
    DivisionBA = 6
End Enum
