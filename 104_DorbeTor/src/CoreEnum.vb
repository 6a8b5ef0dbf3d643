' Declares the numeric enumerations shared across the program, covering pair-ratio spreads, chart
' drawing and palettes, signals, stops, symbols, real-time status, reports and test periods. Most
' of them carry a fixed Guid attribute from System.Runtime.InteropServices, which this import
' makes available; the attribute keeps each type's identity stable when it is exposed through COM.
' Many enums are plain ordinals, but several are bit sets meant to be combined with Or and tested
' with And. A few give the same value to two names, so turning a stored number back into a name is
' not always one-to-one.
Imports System.Runtime.InteropServices

#Region "Variables"

#Region "Pair Ratio"

''' <summary>
''' The five methods run from 0 to 4 with no gaps. Code that stores them as integers, or indexes a
''' table by them, can count on that range.
''' </summary>
Public Enum enuSymPairRatioMethod As Integer
	PriceRatio = 0
	BetaRatio = 1
	Division = 2
	ATRRatio = 3
	SDRRatio = 4
End Enum
''' <summary>
''' No underlying type is given, so it defaults to Integer, the same as the enums that state As
''' Integer. BacketestEnd keeps its spelling as declared.
''' </summary>
Public Enum enuPairRatioDateType
	BacketestEnd = 0
	FloatDate = 1
	Current = 2
	Dynamic = 3
End Enum
''' <summary>
''' Only None has an explicit value, so the rest number themselves in order: Addition is 1,
''' SubtractionAB is 2, SubtractionBA is 3, Multiplication is 4, DivisionAB is 5 and DivisionBA is
''' 6. Inserting or reordering members shifts every stored value after the change. Subtraction and
''' division get separate AB and BA members because the operand order changes the result.
''' </summary>
Public Enum enuSpreadOperation
	None = 0
	Addition           ' A + B
	SubtractionAB      ' A - B
	SubtractionBA      ' B - A
	Multiplication     ' A * B
	DivisionAB         ' A / B
	DivisionBA         ' B / A
End Enum


#End Region
''' <summary>
''' enuTermNone is -1, so the three real terms are exactly the non-negative values 0 to 2.
''' </summary>
<Guid("2D918A40-1AE4-432F-8841-95AAB83F7282")>
Public Enum enuTerm As Integer
	enuTermNone = -1
	enuTermShort = 0    ' Short term.
	enuTermMedium = 1   ' Medium term
	enuTermLong = 2     ' Long term
End Enum
''' <summary>
''' Symbol class bit values.
''' </summary>
<Guid("96276CDB-62D0-4E58-908E-2F619DB4734C")>
Public Enum enuSymbolClass
	''' <summary>
	''' Because enuInvalid is zero, it is the value when no bit is set. Testing it with And always
	''' yields zero, so check it with = instead. The other four are single bits; for example, enuETF
	''' Or enuOptionable is 12.
	''' </summary>
	enuInvalid = &H0
	enuDefault = &H1
	enuGroup = &H2
	enuETF = &H4
	enuOptionable = &H8
End Enum

''' <summary>
''' The sixteen modes fill 1 to 16 with no gaps, and there is no zero member. A field left at its
''' default of 0 therefore matches no name.
''' </summary>
<Guid("E8DA136C-E2E4-4AB9-B13F-6D251216152D")>
Public Enum enuPCDDrawMode As Integer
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
<Guid("9AB09388-6DB0-48B4-9493-BF828EB307D5")>
Public Enum enuPCDGraphMode As Integer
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
''' <summary>
''' The 31 palette slots run from 0 to 30 with no gaps. An array sized enuPalSysBlue + 1 holds one
''' entry per slot.
''' </summary>
<Guid("3F5C4725-B431-49AE-A90F-F8989AFEBCFD")>
Public Enum enuPCDPalette As Integer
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
<Guid("A49D461F-9B4F-4A59-9444-476DE180788C")>
Public Enum enuParamType As Integer
	enuParamTypeFloat = 0
	enuParamTypeInteger = 1
	enuParamTypeBoolean = 2
	enuParamTypeString = 3
	enuParamTypeEnum = 4
	enuParamTypePeriod = 5
	enuParamTypePlot = 6
End Enum
''' <summary>
''' Every direction is negative, from -1 to -8, and none is zero. A default 0 therefore matches no
''' member and can't be mistaken for a direction.
''' </summary>
<Guid("A1FAB64B-28CE-49D1-B4DC-708FF60BD2C0")>
Public Enum enuPatternDirection As Integer
	enuLongCurrent = -1
	enuLongRecent = -2
	enuLongDistant = -3
	enuShortCurrent = -4
	enuShortRecent = -5
	enuShortDistant = -6
	enuNone = -7
	enuBoth = -8
End Enum
''' <summary>
''' -1 defers to the toolbar and 0 switches patterns off. Only 1 to 5 are real levels, so a test of
''' value &gt; 0 selects exactly those.
''' </summary>
<Guid("38D662B0-0C89-421C-B19F-119A19BB2DB0")>
Public Enum enuPatternPower As Integer
	enuPatternPowerToolbarDefined = -1
	enuPatternPowerOff = 0
	enuPatternPower1 = 1
	enuPatternPower2 = 2
	enuPatternPower3 = 3
	enuPatternPower4 = 4
	enuPatternPower5 = 5
End Enum
''' <summary>
''' The negative values -7 to -1 are the non-time chart types, and ticks through yearly run from 0
''' to 6. The sentinels sit well outside that band: enuPeriodInvalid is -100 and enuPeriodAll is
''' 255. A check such as value &gt;= enuPeriodTicks therefore admits 0 to 6 and also 255.
''' </summary>
<Guid("0E95A5EA-C005-4EE2-B32D-7890EAF71B06")>
Public Enum enuPeriodicity As Integer
	enuPeriodInvalid = -100
	enuPeriodHeikinAshi = -7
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
''' <summary>
''' Several names repeat those in enuTrendlineProp but with different numbers. For example,
''' enuLinePropDate1 is 3 here and 103 there, so the two must not be swapped through raw integers.
''' enuLinePropLinetyle keeps its spelling as declared.
''' </summary>
<Guid("AFD475B3-498F-43D2-BCD2-B995DB7AD520")>
Public Enum enuPitchforkProp As Integer
	enuLinePropLineWidth = 0
	enuLinePropLineColor = 1
	enuLinePropLinetyle = 2
	enuLinePropDate1 = 3
	enuLinePropDate2 = 4
	enuLinePropDate3 = 5
	enuLinePropPrice1 = 6
	enuLinePropPrice2 = 7
	enuLinePropPrice3 = 8
	enuLinePropTag = 9
End Enum
<Guid("C3212F64-8868-4589-A67B-AC9431B1F06F")>
Public Enum enuPivotPointType As Integer
	enuPeak = 0
	enuValley = 1
	enuAny = 2
End Enum
''' <summary>
''' Only 0 means success. Values 1 to 7 are named failures and 8 to 10 are pending states. A nonzero
''' test alone therefore cannot tell a rejected order from one still in progress.
''' </summary>
<Guid("C02DDF2A-F19B-4381-B57A-5C56E8CE18E4")>
Public Enum enuPlaceOrderResult As Integer
	enuPlaceOrderResultSuccess = 0
	enuPlaceOrderResultUnknownError = 1
	enuPlaceOrderResultUnknownSymbol = 2
	enuPlaceOrderResultNotEnoughMoney = 3
	enuPlaceOrderResultInvalidOrder = 4
	enuPlaceOrderResultCantShort = 5
	enuPlaceOrderResultNotUpTick = 6
	enuPlaceOrderResultRejected = 7
	enuPlaceOrderResultPendingSubmit = 8
	enuPlaceOrderResultPendingCancel = 9
	enuPlaceOrderResultPreSubmitted = 10
End Enum
<Guid("4657C46F-2E68-4406-8E03-8F8095F84D60")>
Public Enum enuPlotScale As Integer
	enuPlotScaleCustom = 0
	enuPlotScalePrice = 1
	enuPlotScaleVolume = 2
End Enum
''' <summary>
''' enuNumPlotTypes is 8, which equals the count of the real types 0 to 7. It can size arrays or
''' bound loops, and it must be raised if a type is added.
''' </summary>
<Guid("BF7701CA-F0B0-47C0-A0C1-EED7F717ABBA")>
Public Enum enuPlotType As Integer
	enuPlotTypeNone = 0
	enuPlotTypeSystem = 1
	enuPlotTypeIndicator = 2
	enuPlotTypeFilter = 3
	enuPlotTypeStops = 4
	enuPlotTypePatterns = 5
	enuPlotTypeTradePlans = 6
	enuPlotTypeMeasurement = 7
	enuNumPlotTypes = 8
End Enum
''' <summary>
''' enuNone and enuStart are both 0, and enuStrategy and enuEnd are both 16. A loop from enuStart to
''' enuEnd therefore visits 17 values, 0 through 16. Converting 0 or 16 back to text may give either
''' of the two names.
''' </summary>
<Guid("53B25388-6515-4FD0-9233-B2C8119639FB")>
Public Enum enuPortSimCompareField As Integer
	enuNone = 0
	enuStart = 0
	enuLongShort = 1
	enuSymbol = 2
	enuExchange = 3
	enuAdvisor = 4
	enuBTHR = 5
	enuBTAPR = 6
	enuBTNumLongs = 7
	enuBTNumShorts = 8
	enuBTNumTrades = 9
	enuBTNumProfitableLongs = 10
	enuBTNumProfitableShorts = 11
	enuBTNumProfitableTrades = 12
	enuBTNetProfit = 13
	enuBTAvgProfitPerTrade = 14
	enuBTNumDaysInTrade = 15
	enuStrategy = 16
	enuEnd = 16
End Enum
<Guid("05284B11-C90C-4BEC-A8A9-CAB71CA83114")>
Public Enum enuPositionUnit As Integer
	enuDollars = 0
	enuShares = 1
End Enum
''' <summary>
''' There is no zero member: enuInvalid is -1 and the price fields run from 1 to 7. A default 0
''' therefore matches nothing.
''' </summary>
<Guid("95298EE5-4006-4070-A133-8F61BD8BAC43")>
Public Enum enuPrice As Integer
	enuInvalid = -1
	enuOpen = 1
	enuHigh = 2
	enuLow = 3
	enuClose = 4
	enuVolume = 5
	enuOpenInterest = 6
	enuAdjustedClose = 7
End Enum
<Guid("EF3190C8-8EFD-46F1-994D-C9DDB62F2D54")>
Public Enum enuPriceScalePosition As Integer
	enuPriceScaleRight = 0
	enuPriceScaleLeft = 1
End Enum
<Guid("1CF4B32E-7216-4FBD-95CD-649BA23AC52E")>
Public Enum enuPriceUnit As Integer
	enuPriceUnitNone = 0
	enuPriceUnitATR = 1
	enuPriceUnitPercent = 2
	enuPriceUnitPoints = 3
	enuPriceUnitPip = 4
End Enum
<Guid("29C6BFD7-E31C-4279-B55F-094CE24D4FF8")>
Public Enum enuPriority As Integer
	enuPriorityHigh = 0
	enuPriorityNormal = 1
	enuPriorityLow = 2
	enuPrioritySystem = 3
End Enum
''' <summary>
''' This is a bit set. ALL is 15, which is 1 Or 2 Or 4 Or 8, so it covers only the first four
''' requirements. The flags from 16 to 256 lie outside ALL and must be added separately; for
''' example, ALL Or AllowOnlyOnce is 47.
''' </summary>
<Guid("C7285AF2-6A88-449C-A8C4-E12823153360")>
Public Enum enuProcessRequire As Integer
	None = 0
	NotInDataEvent = 1
	NotInAnalysisEvent = 2
	SameProfile = 4
	SameMode = 8
	ALL = 15
	AllowDuringExiting = 16
	AllowOnlyOnce = 32
	EmptyCallstack = 64
	NoUserInteraction = 128
	AlwaysRunThroughTheQueue = 256
End Enum
<Guid("E40FA6A9-D390-412F-AFB1-9494CEB6B3A3")>
Public Enum enuProfileMode As Integer
	enuInvalid = -1
	enuEOD = 0
	enuRT = 1
	enuTest = 2
End Enum
<Guid("788D25D0-EE71-430D-BC18-738092A45F14")>
Public Enum enuProfileType As Integer
	enuInvalid = -1
	enuStocks = 0
	enuFutures = 1
	enuFunds = 2
End Enum
<Guid("12AC38B1-1C3B-45F8-A58D-08FDD4206C5C")>
Public Enum enuRTStartup As Integer
	enuAlways = 0
	enuRTProfile = 1
	enuManual = 2
End Enum
''' <summary>
''' The statistics number from 1 to 22 with no gaps and no zero.
''' </summary>
<Guid("EBB16AB4-450C-468C-905E-871A08CD59A2")>
Public Enum enuRTStatistic As Integer
	enuRTOpen = 1
	enuRTHigh = 2
	enuRTLow = 3
	enuRTLast = 4
	enuRTPrevClose = 5
	enuRTBid = 6
	enuRTAsk = 7
	enuRTVolume = 8
	enuRTOpenInt = 9
	enuRTTradeSize = 10
	enuRTBidSize = 11
	enuRTAskSize = 12
	enuRTBidExchange = 13
	enuRTAskExchange = 14
	enuRTTradeTime = 15
	enuRT52WeekHigh = 16
	enuRT52WeekLow = 17
	enuRTNet = 18
	enuRTNetPct = 19
	enuRTBidIndicator = 20
	enuRTBidTime = 21
	enuRTAskTime = 22
End Enum
''' <summary>
''' The codes split at zero: -1 is failure, 0 is not initialized and 1 is success. Every value from
''' 2 to 14 names a separate connection state.
''' </summary>
<Guid("812FBC30-565C-41FD-A5B6-CDB06A9F5AE5")>
Public Enum enuRTStatusCode As Integer
	enuRTFailure = -1
	enuRTNotInitialized = 0
	enuRTSuccess = 1
	enuRTServerClosed = 2
	enuRTLogoff = 3
	enuRTLogonFailed = 4
	enuRTLogonOK = 5
	enuRTMaxConnectionsReached = 6
	enuRTUserNotFound = 7
	enuRTPasswordNotFound = 8
	enuRTSymbolNotFound = 9
	enuRTTimeout = 10
	enuRTConnectFailed = 11
	enuRTInitializePending = 12
	enuRTDisconnected = 13
	enuRTReconnecting = 14
End Enum
<Guid("0DC50289-0B7C-4C9E-898B-D6DA6F4BD795")>
Public Enum enuRecalcChart As Integer
	enuRecalcChartSystemPlot = 1
	enuRecalcChartRefresh = 2
	enuRecalcChartAll = 3
End Enum
''' <summary>
''' The stages are ordered from 0 to 4, so a comparison such as value &gt;= PRERELEASE selects
''' exactly 3 and 4.
''' </summary>
<Guid("D0E61594-6D2B-4A2A-8040-118FB3DBDCE2")>
Public Enum enuReleaseType As Integer
	ALPHARELEASE = 0
	BETARELEASE = 1
	AUTOBUILD = 2
	PRERELEASE = 3
	OFFICIALRELEASE = 4
End Enum
<Guid("D96F5E78-F08B-4095-878E-ACCD8534A36D")>
Public Enum enuReportTypes As Integer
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
<Guid("F3DBD5DF-CB6F-42CF-8B69-ECB9E6C9B14B")>
Public Enum enuScanList As Integer
	enuScanListAll = 0
	enuScanListCurrent = 1
	enuScanListMySymbols = 2
	enuScanListSpecific = 3
	enuScanListFocusList = 4
End Enum
<Guid("F1D543DE-AAD7-4881-9E8F-B8047B231ECF")>
Public Enum enuSeasonalityFloatingPeriod As Integer
	enuYearly = 0
	enuQuarterly = 1
	enuMonthly = 2
	enuWeekly = 3
	enuDaily = 4
End Enum
<Guid("A71881BD-FB8E-4DB0-9D23-FC450CAD564D")>
Public Enum enuSeasonalityPeriodicity As Integer
	enuSeasonalityQuarterly = 0
	enuSeasonalityMonthly = 1
	enuSeasonalityWeekOfYear = 2
	enuSeasonalityWeekOfQuarter = 3
	enuSeasonalityDayOfMonth = 4
	enuSeasonalityDayOfWeek = 5
	enuSeasonalityHourOfWeek = 6
	enuSeasonalityHourOfDay = 7
End Enum
<Guid("EAB13365-5277-4339-8F6D-42F27436B8DD")>
Public Enum enuSectorPlacement As Integer
	enuAuto = 0
	enuMaxRows = 1
	enuMaxCols = 2
End Enum
''' <summary>
''' Quotes, intraday and historical are single bits: 1, 2 and 4. enuServiceAll is 65535, which sets
''' all sixteen low bits. As a result, enuServiceAll And any one service is that service's own bit;
''' for example, enuServiceAll And enuServiceHistorical is 4.
''' </summary>
<Guid("8910E4E4-F4E3-4035-B986-5B3056932366")>
Public Enum enuService As Integer
	enuServiceQuotes = 1
	enuServiceIntraday = 2
	enuServiceHistorical = 4
	enuServiceAll = 65535
End Enum
<Guid("5E3F2301-2FCF-4C27-86E4-ED975339D342")>
Public Enum enuSignalAlertDirections As Integer
	Both = 0
	SigLong = 1
	SigShort = 2
End Enum
''' <summary>
''' Every member except none is a distinct power of two, but they are not listed in ascending order.
''' The pending bits 2048 to 8192 fall between the reinforcing and trading bits, and the two partial
''' flags are bits 28 and 29. Combined values add up; for example, enuSignalsLong Or
''' enuSignalsPendingLong is 4097.
''' </summary>
<Guid("0D954800-65F2-4CDD-8107-28D12638D0A1")>
Public Enum enuSignals As Integer
	enuSignalsNone = 0
	enuSignalsLong = 1
	enuSignalsShort = 2
	enuSignalsExit = 4
	enuSignalsReinforcingLong = 512
	enuSignalsReinforcingShort = 1024
	enuSignalsTradingLong = 16384
	enuSignalsTradingShort = 32768
	enuSignalsPendingLong = 4096
	enuSignalsPendingShort = 8192
	enuSignalsPendingExit = 2048
	enuSignalsPartialBuy = 268435456
	enuSignalsPartialSell = 536870912
End Enum
<Guid("1ECE6E33-A6BD-4C11-BF98-BD0EF8D78885")>
Public Enum enuSimulationPeriod As Integer
	enuBackTest = 0
	enuForwardTest = 1
	enuBoth = 2
	enuDateRange = 3
End Enum
<Guid("E6FEE784-F7B2-4873-9212-F3DCD9A22B87")>
Public Enum enuSortType As Integer
	enuDataSingle = 0
	enuDataInteger = 1
	enuDataString = 2
End Enum
''' <summary>
''' Every stop is a multiple of 16 from 16 to 496, so value And 15 is 0 for each one. value \ 16
''' gives 1 to 31; for example, enuStopEndOfData gives 31. The steps 160 to 208, 464 and 480 are
''' unused.
''' </summary>
<Guid("3685C3E7-01D4-44D5-A58A-4119741C735D")>
Public Enum enuStops As Integer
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
	enuStopOptionStrike = 288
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
<Guid("B16A63D1-C03B-47A7-89C2-4A2ABF432803")>
Public Enum enuStrategyExitType As Integer
	enuAny = 0
	enuMechanical = 1
	enuNextPivotPoint = 2
End Enum
<Guid("3C72BFA9-A9F5-4239-B56F-DAFAE3DA62C7")>
Public Enum enuStrategyOptimizationType As Integer
	enuAny = 0
	enuNonOptimized = 1
	enuOptimized = 2
End Enum
''' <summary>
''' These are sixteen single-bit flags from 1 to 32768, meant to be combined. For example,
''' enuSymbolAnalyze Or enuSymbolRunStrategies is 96, and And with either flag returns that flag.
''' </summary>
<Guid("4CCED98F-2407-4F03-BDC5-4F2D8042082B")>
Public Enum enuSymbolCommand As Integer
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
	enuSymbolCalculateSystemColumns = 32768
End Enum
<Guid("335AA148-FC5F-4536-BDE3-2779838D370F")>
Public Enum enuSymbolSource As Integer
	enuPortfolio = 0
	enuSymbolList = 1
	enuSymbol = 2
End Enum
<Guid("133104F1-6449-428A-AD1B-F00E4EA3E45E")>
Public Enum enuSymbolTestPriority As Integer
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
''' <summary>
''' -1 marks an invalid type and 0 a type not yet set. These are kept as two separate states ahead
''' of the real types 1 to 14.
''' </summary>
<Guid("FA75842D-3538-4919-B8ED-FE6B8998F96A")>
Public Enum enuSymbolType As Integer
	enuSymbolTypeInvalid = -1
	enuSymbolTypeNotSet = 0
	enuSymbolTypeStock = 1
	enuSymbolTypeGroup = 2
	enuSymbolTypeIndex = 3
	enuSymbolTypeStockSpread = 4
	enuSymbolTypeCommodity = 5
	enuSymbolTypeFuture = 6
	enuSymbolTypeFutureSpread = 7
	enuSymbolTypeFund = 8
	enuSymbolTypeComposite = 9
	enuSymbolTypeOption = 10
	enuSymbolTypeForex = 11
	enuSymbolTypeForexBase = 12
	enuSymbolTypeOptionableEquity = 13
	enuSymbolTypeOptionableEquityV2 = 14
End Enum
<Guid("41604ECA-40D7-4C83-AF16-9CE5AEB9F073")>
Public Enum enuSystemClass As Integer
	enuSystemClassOscillator = 0
	enuSystemClassMovingAverage = 1
	enuSystemClassTrend = 2
	enuSystemClassPattern = 3
	enuSystemClassDivergence = 4
End Enum
<Guid("ACC8B9E8-88A7-496C-B825-0FAB7FEF95F5")>
Public Enum enuSystemPalette As Integer
	enuSystemPaletteGreen = 0
	enuSystemPaletteBrightPurple = 1
	enuSystemPaletteDarkRed = 2
	enuSystemPaletteDarkGrey = 3
	enuSystemPaletteBrightRed = 4
	enuSystemPaletteWhite = 5
	enuSystemPaletteBlue = 6
End Enum
<Guid("01B661C8-F1D5-4D2A-94CF-BB1630E97248")>
Public Enum enuSystemPlotType As Integer
	enuSystemPlotTypeNone = -1
	enuSystemPlotTypeFull = 0
	enuSystemPlotTypeAnnotation = 1
	enuSystemPlotTypeBoth = 2
End Enum
<Guid("5ED955FE-3D6A-486A-A4EC-9F7C601FEF48")>
Public Enum enuSystemSignalsMethod As Integer
	enuSystemSignalsMethodOFF = 0
	enuSystemSignalsMethodANY = 1
	enuSystemSignalsMethodALL = 2
	enuSystemSignalsMethodPERCENT = 3
End Enum
<Guid("6AA6E3B7-AF05-4985-91A4-77C89E918FFB")>
Public Enum enuTargetMethod As Integer
	enuTargetFibonacci = 0
	enuTargetTirone = 1
	enuTargeFibExtensions = 2
	enuTargetCustom = 3
End Enum
<Guid("C7DB0F51-5024-46BA-BA99-86098D9F5E96")>
Public Enum enuTargetMode As Integer
	enuNone = 0
	enuLong = 1
	enuShort = 2
	enuAuto = 3
End Enum
''' <summary>
''' The underlying type is Byte, so stored values are limited to 0 to 255 and cannot be negative.
''' Here enuBackTest is 1, while in enuSimulationPeriod it is 0, so the two enums cannot be swapped
''' as integers.
''' </summary>
<Guid("F02075C4-A15D-43C2-9884-D2B0980235DF")>
Public Enum enuTestPeriod As Byte
	enuNotSet = 0
	enuBackTest = 1
	enuForwardTest = 2
	enuNone = 3
End Enum
<Guid("A7F577A1-F0E9-4E51-9D75-5C0EA320196C")>
Public Enum enuTestPeriodType As Integer
	enuTestPeriodTypeFloating = 0
	enuTestPeriodTypeFixed = 1
End Enum
''' <summary>
''' Left, Top and NoUpdateCP all equal 0, so none of them can be detected with And. BaseLine is 24,
''' which includes the Bottom bit 8. A test of value And enuTextAlignBottom is therefore nonzero for
''' BaseLine too.
''' </summary>
<Guid("CD79801F-346A-432F-99DA-513EAEAFA36F")>
Public Enum enuTextAlign As Integer
	enuTextAlignLeft = 0
	enuTextAlignRight = 2
	enuTextAlignCenter = 6
	enuTextAlignTop = 0
	enuTextAlignBottom = 8
	enuTextAlignBaseLine = 24
	enuTextAlignNoUpdateCP = 0
	enuTextAlignUpdateCP = 1
End Enum
''' <summary>
''' The corner values are sums of single flags. RightBottom is 10, from Right 2 plus Bottom 8, and
''' Center is 5, from HCenter 1 plus VCenter 4. LeftTop, Left and Top are all 0. Only some values
''' match enuTextAlign; for example, Center is 6 there.
''' </summary>
<Guid("24112016-3E76-491C-AE60-A7E12DF18313")>
Public Enum enuTextFormat As Integer
	enuTextFormatLeftTop = 0
	enuTextFormatLeftBottom = 8
	enuTextFormatLeft = 0
	enuTextFormatTop = 0
	enuTextFormatRightTop = 2
	enuTextFormatRightBottom = 10
	enuTextFormatRight = 2
	enuTextFormatBottom = 8
	enuTextFormatHCenter = 1
	enuTextFormatVCenter = 4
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
''' <summary>
''' The sign splits the range. The intraday frames are -5 to -1, daily and longer are 1 to 5, and 0
''' is unused. Daily is 1 here but 2 in enuPeriodicity, so the two enums cannot be swapped as
''' integers. enuMonthy keeps its spelling as declared.
''' </summary>
<Guid("6F8824B0-12AB-46D0-A58F-AE24BEE27976")>
Public Enum enuTimeframe As Integer
	enu1Min = -5
	enu5Min = -4
	enu15Min = -3
	enu30Min = -2
	enu60Min = -1
	enuDaily = 1
	enuWeekly = 2
	enuMonthy = 3
	enuQuarterly = 4
	enuYearly = 5
End Enum
<Guid("16DB995D-69D4-4403-B0A1-A404BA85E47D")>
Public Enum enuTimeframeMethod As Integer
	enuDynamic = 1
	enuPrevBar = 2
	enuPrevBarNative = 3
End Enum
<Guid("C8857CCC-8329-4DE3-A8D4-41B85B25DF37")>
Public Enum enuTrackType As Integer
	enuTrackTypeVote = 0
	enuTrackTypeSystem = 1
	enuTrackTypeFilter = 2
End Enum
<Guid("9E640583-B285-4348-8C60-E1C0C0CBE0F0")>
Public Enum enuTradeSizeUnit As Integer
	enuTradeSizeUnitDollar = 0
	enuTradeSizeUnitPercent = 1
	enuTradeSizeUnitShares = 2
End Enum
''' <summary>
''' enuBoth is 3, which is enuShorts 1 Or enuLongs 2, so And tests work. For example, enuBoth And
''' enuLongs is 2, and enuShorts And enuLongs is 0.
''' </summary>
<Guid("F8D51A2B-CFC7-4E48-B3C1-28306FED04AC")>
Public Enum enuTradeTypes As Integer
	enuShorts = 1
	enuLongs = 2
	enuBoth = 3
End Enum
''' <summary>
''' enuInvalid takes 0, so a field left at its default reads as no session.
''' </summary>
<Guid("C42C5116-868B-48F2-8A2C-00329A02A8A4")>
Public Enum enuTradingSession As Integer
	enuInvalid = 0
	enuRTH = 1
	enuPreMarket = 2
	enuPostMarket = 3
End Enum
''' <summary>
''' The underlying type is Short and the values start at 100. That keeps them apart from the 0-based
''' enuPitchforkProp numbers that share several names.
''' </summary>
<Guid("9D808F7A-9193-4ED3-8A6C-E1B6B0BD151C")>
Public Enum enuTrendlineProp As Short
	enuLinePropStyle = 100
	enuLinePropWidth = 101
	enuLinePropColor = 102
	enuLinePropDate1 = 103
	enuLinePropDate2 = 104
	enuLinePropPrice1 = 105
	enuLinePropPrice2 = 106
	enuLinePropTag = 107
	enuLinePropAlert = 108
	enuLinePropAlertEnabled = 109
	enuGraphPoints = 110
	enuInRange = 111
End Enum
<Guid("C79506D2-D94C-4EC0-9534-B9F401342C16")>
Public Enum enuUnitType As Integer
	enuUnitPrice = 1
	enuUnitReturn = 2
End Enum
#End Region
