''' <summary>
''' Defines the named numeric codes that the rest of the program shares: chart palette slots,
''' periodicities, signals, stops, symbol and profile kinds, report and script kinds, text layout
''' flags and more. All but three enumerations carry a fixed Guid attribute from
''' System.Runtime.InteropServices, which keeps their type identity stable when exposed through COM.
''' Some are plain sequential codes. Others are bit flags, meant to be combined with Or and tested
''' with And. Several declare alias members that mark the ends of a range. Implicitly numbered
''' members take their value from their position, so inserting or reordering members renumbers every
''' member after them.
''' </summary>
<System.Runtime.InteropServices.Guid("8D801C2F-11DB-4E41-8DC5-EC6D61624603")> _
Public Enum enuPCDPalette
    ''' <summary>
    ''' Members are numbered from 0 in order, so enuPalPcdMarkBT is 21, the Graph entries are 22 to
    ''' 25 and the SystemsCalcDisplay entries are 26 to 30; a member inserted anywhere above shifts
    ''' all of those.
    ''' </summary>
    enuPalPrice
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
    enuPalSigLong
    enuPalSigShort
    enuPalSigExit
    enuPalSidTxt
    enuPalSidTxtSel
    enuPalPcdMarkBT

    'the following are valid only for Graph controls
    enuPalGraphText
    enuPalGraphLine
    enuPalGraphAlert
    enuPalGraphEights

    'the following are valid only for SystemsCalcDisplay controls
    enuPalSysGenEntry
    enuPalSysGenExit
    enuPalSysConfirmEntry
    enuPalSysConfirmExit
    enuPalSysBlue
End Enum

''' <summary>
''' Has no Guid attribute, unlike most enumerations here; members are implicitly 0 to 3 in the order
''' listed.
''' </summary>
Public Enum enuPairRatioDateType
    BacketestEnd
    FloatDate
    Current
    Dynamic
End Enum

<System.Runtime.InteropServices.Guid("03C9E1CE-DEF7-40F4-B606-B2C07E748810")> _
Public Enum enuParamType
    enuParamTypeFloat = 0
    enuParamTypeInteger = 1
    enuParamTypeBoolean = 2
    enuParamTypeString = 3
    enuParamTypeEnum = 4
    enuParamTypePeriod = 5
    enuParamTypePlot = 6
End Enum

''' <summary>
''' Every member is negative, from -1 down to -8, so 0 matches no direction and a zero-initialized
''' variable holds no named value.
''' </summary>
<System.Runtime.InteropServices.Guid("F78ABA61-A8BD-43DB-9511-2D80CB2D1473")> _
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

''' <summary>
''' Only the first value is explicit; enuPatternPowerOff follows as 0 and enuPatternPower1 to
''' enuPatternPower5 as 1 to 5, so each power level's number equals its digit.
''' </summary>
<System.Runtime.InteropServices.Guid("E6127D70-8A40-4C05-9F49-941638027852")> _
Public Enum enuPatternPower
    enuPatternPowerToolbarDefined = -1
    enuPatternPowerOff
    enuPatternPower1
    enuPatternPower2
    enuPatternPower3
    enuPatternPower4
    enuPatternPower5
End Enum

''' <summary>
''' Values fall in separate bands: enuPeriodInvalid at -100, the non-time chart types just below
''' zero, time-based bars from 0 upward, and enuPeriodAll at 255, well apart from the rest.
''' </summary>
<System.Runtime.InteropServices.Guid("4FDC053B-8755-4A9F-AE98-806BF823B809")> _
Public Enum enuPeriodicity
    enuPeriodInvalid = -100

    ''' <summary>
    ''' The members below count up from -7: PointAndFigure -6, Renko -5, Kagi -4, ThreeLineBreak -3,
    ''' Range -2, Volume -1. Adding one here without moving the -7 start would push enuPeriodVolume
    ''' to 0, colliding with enuPeriodTicks.
    ''' </summary>
    enuPeriodHeikinAshi = -7
    enuPeriodPointAndFigure
    enuPeriodRenko
    enuPeriodKagi
    enuPeriodThreeLineBreak
    enuPeriodRange
    enuPeriodVolume

    ''' <summary>
    ''' Ticks 0, Minutes 1, Daily 2, Weekly 3, Monthly 4, Quarterly 5, Yearly 6. A test such as n
    ''' &lt; enuPeriodTicks is true both for the non-time types and for enuPeriodInvalid.
    ''' </summary>
    enuPeriodTicks = 0
    enuPeriodMinutes
    enuPeriodDaily
    enuPeriodWeekly
    enuPeriodMonthly
    enuPeriodQuarterly
    enuPeriodYearly
    enuPeriodAll = 255
End Enum

''' <summary>
''' Numbered 0 to 9, while the similarly named members of enuTrendlineProp start at 100, so values
''' of the two enumerations cannot be used in place of each other.
''' </summary>
<System.Runtime.InteropServices.Guid("682336B4-03AC-4F56-BC49-7A8EAC330792")> _
Public Enum enuPitchforkProp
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

<System.Runtime.InteropServices.Guid("09D55D7A-3128-41AA-AF1F-9A286E2592B4")> _
Public Enum enuPivotPointType
    enuPeak = 0
    enuValley = 1
    enuAny = 2
End Enum

<System.Runtime.InteropServices.Guid("F0AA0CAF-8053-4A11-994F-F1E7DF8A2DCB")> _
Public Enum enuPlaceOrderResult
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

<System.Runtime.InteropServices.Guid("9BA6A5A3-19DF-48D7-8777-14B31E7D0983")> _
Public Enum enuPlotScale
    enuPlotScaleCustom
    enuPlotScalePrice
    enuPlotScaleVolume
End Enum

'; Plot type ids
<System.Runtime.InteropServices.Guid("380D1B37-9CD0-461C-9D1B-A2DF69FE812C")> _
Public Enum enuPlotType 'Sensitive to optimization type !
    enuPlotTypeNone
    enuPlotTypeSystem
    enuPlotTypeIndicator
    enuPlotTypeFilter
    enuPlotTypeStops
    enuPlotTypePatterns
    enuPlotTypeTradePlans
    enuPlotTypeMeasurement
    ''' <summary>
    ''' Equals 8, the count of the types above it (enuPlotTypeNone 0 through enuPlotTypeMeasurement
    ''' 7); it stays equal to that count only while new types are inserted above it.
    ''' </summary>
    enuNumPlotTypes
End Enum

<System.Runtime.InteropServices.Guid("4D240713-81F2-4F9D-BB77-933130285176")> _
Public Enum enuPortSimCompareField
    enuNone
    ''' <summary>
    ''' The alias shares 0 with enuNone, and implicit numbering continues from the alias, so
    ''' enuLongShort is 1, enuSymbol 2 and so on up to enuStrategy at 16.
    ''' </summary>
    enuStart = enuNone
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
    ''' <summary>
    ''' Aliases enuStrategy at 16, so enuStart to enuEnd covers the 17 values 0 to 16; a member
    ''' appended after enuStrategy lies outside that range unless enuEnd is moved to it.
    ''' </summary>
    enuEnd = enuStrategy
End Enum

<System.Runtime.InteropServices.Guid("3F4732D2-E81A-4B12-8F77-409FEA00A54F")> _
Public Enum enuPositionUnit
    enuDollars
    enuShares
End Enum

''' <summary>
''' No member has the value 0, so a zero-initialized enuPrice matches none of the names, not even
''' enuInvalid.
''' </summary>
<System.Runtime.InteropServices.Guid("474627FC-F8DD-424C-AF04-DCDAFA3CE1E4")> _
Public Enum enuPrice
    enuInvalid = -1
    enuOpen = 1
    enuHigh = 2
    enuLow = 3
    enuClose = 4
    enuVolume = 5
    enuOpenInterest = 6
    enuAdjustedClose = 7
End Enum

<System.Runtime.InteropServices.Guid("BFA28090-B8A0-4389-8F22-5D0E1146E1ED")> _
Public Enum enuPriceScalePosition
    enuPriceScaleRight
    enuPriceScaleLeft
End Enum

<System.Runtime.InteropServices.Guid("C77DD26E-1C83-4010-9D83-238B5BAB260C")> _
Public Enum enuPriceUnit
    enuPriceUnitNone = 0
    enuPriceUnitATR = 1
    enuPriceUnitPercent = 2
    enuPriceUnitPoints = 3
    enuPriceUnitPip = 4
End Enum

<System.Runtime.InteropServices.Guid("C7D456FE-9AB3-4C31-96C6-053126684715")> _
Public Enum enuPriority

    enuPriorityHigh = 0
    enuPriorityNormal = 1
    enuPriorityLow = 2
    enuPrioritySystem = 3

End Enum

''' <summary>
''' Flag values: each member from NotInDataEvent up is a separate bit, so requirements combine with
''' Or.
''' </summary>
<System.Runtime.InteropServices.Guid("8256AEAC-D0FD-45B0-977D-0EE94BFD1ECB")> _
Public Enum enuProcessRequire
    None = 0
    NotInDataEvent = 1
    NotInAnalysisEvent = 2
    SameProfile = 4
    SameMode = 8
    ''' <summary>
    ''' 15 is 1 Or 2 Or 4 Or 8, so ALL covers only the four requirements above it; the flags from 16
    ''' upward must be added separately, e.g. ALL Or AllowOnlyOnce gives 47.
    ''' </summary>
    ALL = 15
    AllowDuringExiting = 16
    AllowOnlyOnce = 32
    EmptyCallstack = 64
    NoUserInteraction = 128
    AlwaysRunThroughTheQueue = 256
End Enum

<System.Runtime.InteropServices.Guid("08809A52-80C2-4569-B107-C9B548046125")> _
Public Enum enuProfileMode '; profile mode
    enuInvalid = -1   ' profileInvalid
    enuEOD = &H0   ' profileEOD
    enuRT = &H1   ' profileRT
    enuTest = &H2   ' profileTest
End Enum

''' <summary>
''' Because enuInvalid is -1, the implicit members follow as enuStocks 0, enuFutures 1 and enuFunds
''' 2, so a zero-initialized value reads as stocks rather than invalid.
''' </summary>
<System.Runtime.InteropServices.Guid("14C59846-2130-4E7E-8805-EC8C3EF20268")> _
Public Enum enuProfileType
    enuInvalid = -1
    enuStocks
    enuFutures
    enuFunds
End Enum

<System.Runtime.InteropServices.Guid("72E0A6FB-D06F-48C9-A037-61324343125D")> _
Public Enum enuRTStartup
    enuAlways = 0
    enuRTProfile = 1
    enuManual = 2
End Enum

''' <summary>
''' Numbering starts at 1; 0 is not a statistic.
''' </summary>
<System.Runtime.InteropServices.Guid("1D2CDEA9-0704-4412-B272-D73E5D4B6BC8")> _
Public Enum enuRTStatistic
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
''' enuRTNotInitialized is 0, so it is the value a fresh variable holds; failure has its own
''' negative code.
''' </summary>
<System.Runtime.InteropServices.Guid("9DB0AD84-C138-468C-93BE-69E18B6FC825")> _
Public Enum enuRTStatusCode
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

<System.Runtime.InteropServices.Guid("974643E0-E6D1-42EE-A02B-B9F065655A20")> _
Public Enum enuRecalcChart
    enuRecalcChartSystemPlot = 1
    enuRecalcChartRefresh = 2
    ''' <summary>
    ''' 3 equals enuRecalcChartSystemPlot Or enuRecalcChartRefresh (1 Or 2), so an And test for
    ''' either flag succeeds on it.
    ''' </summary>
    enuRecalcChartAll = 3
End Enum

<System.Runtime.InteropServices.Guid("73BC7371-75FC-472F-BBF3-5C8D981049CE")> _
Public Enum enuReleaseType
    ALPHARELEASE = 0
    BETARELEASE = 1
    AUTOBUILD = 2
    PRERELEASE = 3
    OFFICIALRELEASE = 4
End Enum

<System.Runtime.InteropServices.Guid("023CCD1D-A8BA-4010-B4F3-F49BECB2B856")> _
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

<System.Runtime.InteropServices.Guid("5A9ED268-9D95-4169-BA08-DCA669D3C60C")> _
Public Enum enuScanList
    enuScanListAll
    enuScanListCurrent
    enuScanListMySymbols
    enuScanListSpecific
    enuScanListFocusList
End Enum

<System.Runtime.InteropServices.Guid("DCC31B6C-41B7-49F7-9CE3-7551E9068597")> _
Public Enum enuSeasonalityFloatingPeriod
    enuYearly
    enuQuarterly
    enuMonthly
    enuWeekly
    enuDaily
End Enum

<System.Runtime.InteropServices.Guid("0D363842-3D72-462E-8C5C-6F7F3C7C2B89")> _
Public Enum enuSeasonalityPeriodicity
    enuSeasonalityQuarterly = 0
    enuSeasonalityMonthly = 1
    enuSeasonalityWeekOfYear = 2
    enuSeasonalityWeekOfQuarter = 3
    enuSeasonalityDayOfMonth = 4
    enuSeasonalityDayOfWeek = 5
    enuSeasonalityHourOfWeek = 6
    enuSeasonalityHourOfDay = 7
End Enum

<System.Runtime.InteropServices.Guid("D1795E19-91CD-45E6-ADE9-28593C66447F")> _
Public Enum enuSectorPlacement
    enuAuto = 0
    enuMaxRows = 1
    enuMaxCols = 2
End Enum

<System.Runtime.InteropServices.Guid("54CC2C3F-1347-4016-B09F-9F6CC6A45029")> _
Public Enum enuService
    enuServiceQuotes = 1
    enuServiceIntraday = 2
    enuServiceHistorical = 4
    ''' <summary>
    ''' 65535 sets all sixteen low bits, so And with any of 1, 2 or 4 on this value is nonzero, and
    ''' so are tests for bits not named here.
    ''' </summary>
    enuServiceAll = 65535
End Enum

<System.Runtime.InteropServices.Guid("9A540D26-5CE8-4749-ABD7-F0B67414C97C")> _
Public Enum enuSignalAlertDirections
    Both
    SigLong
    SigShort
End Enum

'; Signals
<System.Runtime.InteropServices.Guid("E80BA552-F3D6-4E5E-9959-E10657A943B6")> _
Public Enum enuSignals 'Changing this can have serious consequences
    ''' <summary>
    ''' Each nonzero member is its own bit, so states combine with Or and are tested with And. For
    ''' example, enuSignalsLong Or enuSignalsPendingExit is 1 + 2048 = 2049, and 2049 And
    ''' enuSignalsExit is 0. enuSignalsNone has no bit, so it must be tested by equality, since And
    ''' with it always gives 0.
    ''' </summary>
    enuSignalsNone = 0
    enuSignalsLong = 1
    enuSignalsShort = 2
    enuSignalsExit = 4
    ''' <summary>
    ''' Bit values in this group: reinforcing 512 and 1024, pending exit 2048, pending long 4096,
    ''' pending short 8192, trading long 16384, trading short 32768; the values 8 through 256 are
    ''' not assigned.
    ''' </summary>
    enuSignalsReinforcingLong = &H200
    enuSignalsReinforcingShort = &H400
    enuSignalsTradingLong = &H4000
    enuSignalsTradingShort = &H8000
    enuSignalsPendingLong = &H1000
    enuSignalsPendingShort = &H2000
    enuSignalsPendingExit = &H800

    ''' <summary>
    ''' &amp;H10000000 is 268435456 and &amp;H20000000 is 536870912, both far above the other flags
    ''' and still within the positive Integer range.
    ''' </summary>
    enuSignalsPartialBuy = &H10000000
    enuSignalsPartialSell = &H20000000
End Enum

<System.Runtime.InteropServices.Guid("13D39F8C-3E13-4708-B8D6-D3B787627FE5")> _
Public Enum enuSimulationPeriod
    enuBackTest
    enuForwardTest
    enuBoth
    enuDateRange
End Enum

<System.Runtime.InteropServices.Guid("DD6B20A1-7CF7-4CE0-8FAC-4F385B81F804")> _
Public Enum enuSortType
    enuDataSingle
    enuDataInteger
    enuDataString
End Enum

Public Enum enuSpreadOperation
    None = 0
    Addition = 1
    SubtractionAB = 2
    SubtractionBA = 3
    Multiplication = 4
    DivisionAB = 5
    DivisionBA = 6
End Enum

''' <summary>
''' Every value is a multiple of 16 (16 through 496), so the low four bits of a member are always
''' zero; 160 to 208, 464 and 480 are not assigned.
''' </summary>
<System.Runtime.InteropServices.Guid("F30211F9-822A-4B58-80A5-852F7FC25006")> _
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

<System.Runtime.InteropServices.Guid("84708895-AE9F-47C0-A08C-B9F2E6393268")> _
Public Enum enuStrategyExitType
    enuAny = 0
    enuMechanical = 1
    enuNextPivotPoint = 2
End Enum

<System.Runtime.InteropServices.Guid("A4DA25B4-F8FB-4BD0-A119-20455D68F080")> _
Public Enum enuStrategyOptimizationType
    enuAny = 0
    enuNonOptimized = 1
    enuOptimized = 2
End Enum

Public Enum enuSymPairRatioMethod
    PriceRatio = 0
    BetaRatio = 1
    Division = 2
    ATRRatio = 3
    SDRRatio = 4
End Enum

'; Symbol class
<System.Runtime.InteropServices.Guid("EA09CACF-7860-4E78-909B-DBBF08885544")> _
Public Enum enuSymbolClass 'Symbol class
    ''' <summary>
    ''' Flag values: a symbol that is both an ETF and optionable is 4 Or 8 = 12, which matches no
    ''' single member, so tests should use And. enuInvalid, 0, has no bit set.
    ''' </summary>
    enuInvalid = 0
    enuDefault = &H1   ' SymbolClass   01 default
    enuGroup = &H2   ' SymbolClass   02 group
    enuETF = &H4   ' SymbolClass   04 ETF
    enuOptionable = &H8   ' SymbolClass   08 optionable
End Enum

''' <summary>
''' Each member is a distinct power of two from 1 to 32768, so one value can request several
''' commands joined with Or.
''' </summary>
<System.Runtime.InteropServices.Guid("384F13F7-A514-4DB9-92EA-934175F1874D")> _
Public Enum enuSymbolCommand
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

<System.Runtime.InteropServices.Guid("4A8E6AA0-9C6A-4D0B-9C72-0F51CDE33056")> _
Public Enum enuSymbolSource
    enuPortfolio = 0
    enuSymbolList = 1
    enuSymbol = 2
End Enum

<System.Runtime.InteropServices.Guid("1859275D-AD21-48AB-BA97-53B30259CCE2")> _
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

<System.Runtime.InteropServices.Guid("449DEA2E-91DF-436C-9A1F-16A48A3C9D35")> _
Public Enum enuSymbolType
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

<System.Runtime.InteropServices.Guid("14142091-D7F1-41BE-B543-5CC0FFF30047")> _
Public Enum enuSystemClass
    enuSystemClassOscillator
    enuSystemClassMovingAverage
    enuSystemClassTrend
    enuSystemClassPattern
    enuSystemClassDivergence
End Enum

<System.Runtime.InteropServices.Guid("866E6CBA-7662-475F-983E-2643EC28E5CB")> _
Public Enum enuSystemPalette
    enuSystemPaletteGreen = 0
    enuSystemPaletteBrightPurple = 1
    enuSystemPaletteDarkRed = 2
    enuSystemPaletteDarkGrey = 3
    enuSystemPaletteBrightRed = 4
    enuSystemPaletteWhite = 5
    enuSystemPaletteBlue = 6
End Enum

<System.Runtime.InteropServices.Guid("E4CB2B55-123C-4A1A-917D-9AE57F422E34")> _
Public Enum enuSystemPlotType
    enuSystemPlotTypeNone = -1
    enuSystemPlotTypeFull = 0
    enuSystemPlotTypeAnnotation = 1
    enuSystemPlotTypeBoth = 2
End Enum

<System.Runtime.InteropServices.Guid("35DC5C4D-82F1-45B2-A543-E6CD75B5C69A")> _
Public Enum enuSystemSignalsMethod
    enuSystemSignalsMethodOFF
    enuSystemSignalsMethodANY
    enuSystemSignalsMethodALL
    enuSystemSignalsMethodPERCENT
End Enum

<System.Runtime.InteropServices.Guid("C22DD976-BDAA-46E3-99EB-462E4679E048")> _
Public Enum enuTargetMethod
    enuTargetFibonacci
    enuTargetTirone
    enuTargeFibExtensions
    enuTargetCustom
End Enum

<System.Runtime.InteropServices.Guid("BC57B329-064C-48C9-8E83-15B29B9F8915")> _
Public Enum enuTargetMode
    enuNone
    enuLong
    enuShort
    enuAuto
End Enum

<System.Runtime.InteropServices.Guid("DD4C21BB-E863-4D08-8FC9-0E97CAB4519F")> _
Public Enum enuTerm
    enuTermNone = -1
    enuTermShort = 0
    enuTermMedium = 1
    enuTermLong = 2
End Enum

''' <summary>
''' Stored in a single byte. enuNotSet is 0, the default, followed by enuBackTest 1, enuForwardTest
''' 2 and enuNone 3; these numbers differ from the same names in enuSimulationPeriod, where
''' enuBackTest is 0.
''' </summary>
<System.Runtime.InteropServices.Guid("F51AE30B-E334-4B25-A697-24C7592D2A64")> _
Public Enum enuTestPeriod As Byte
    enuNotSet
    enuBackTest
    enuForwardTest
    enuNone
End Enum

<System.Runtime.InteropServices.Guid("2F035E33-5F64-45FF-9476-16D9D92B9226")> _
Public Enum enuTestPeriodType
    enuTestPeriodTypeFloating
    enuTestPeriodTypeFixed
End Enum

''' <summary>
''' Left, Top and NoUpdateCP all equal 0, so a 0 cannot tell them apart. Values combine with Or,
''' e.g. Center Or Bottom is 6 Or 8 = 14. BaseLine, 24, includes the bit 8 used by Bottom, so an And
''' test for Bottom also succeeds on BaseLine.
''' </summary>
<System.Runtime.InteropServices.Guid("D0F45DFA-8DD0-497A-8156-C9E2047D69B1")> _
Public Enum enuTextAlign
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
''' LeftTop, Left and Top are all 0. The compound members are unions of the simple ones: RightBottom
''' 10 = Right 2 Or Bottom 8, and Center 5 = HCenter 1 Or VCenter 4. The members from WordBreak up
''' are single bits added with Or.
''' </summary>
<System.Runtime.InteropServices.Guid("8643A8B1-9FC3-4D1B-80D1-66B57C367686")> _
Public Enum enuTextFormat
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

<System.Runtime.InteropServices.Guid("D8A58CBC-86E6-4E35-BE87-8134D3FB57B4")> _
Public Enum enuTrackType
    enuTrackTypeVote
    enuTrackTypeSystem
    enuTrackTypeFilter
End Enum

<System.Runtime.InteropServices.Guid("7A6167C7-7EA5-45CF-A5B2-705E0846FDAC")> _
Public Enum enuTradeTypes
    enuShorts = 1
    enuLongs = 2
    ''' <summary>
    ''' 3 is enuShorts Or enuLongs (1 Or 2), so an And test for either side succeeds on enuBoth.
    ''' </summary>
    enuBoth = 3
End Enum

<System.Runtime.InteropServices.Guid("625D7C0F-399D-4E2A-A3F1-544F33E17661")> _
Public Enum enuTradingSession
    enuInvalid = 0
    enuRTH = 1
    enuPreMarket = 2
    enuPostMarket = 3
End Enum

' Linetool types
<System.Runtime.InteropServices.Guid("F5D982C4-30C0-45C3-8379-38E0C31F78C9")> _
Public Enum enuTrendlineProp As Short
    ''' <summary>
    ''' Stored as Short and starting at 100, so the implicit members run Width 101, Color 102, Date1
    ''' 103, Date2 104, Price1 105, Price2 106, Tag 107, Alert 108, AlertEnabled 109, enuGraphPoints
    ''' 110 and enuInRange 111.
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
    enuInRange
End Enum

<System.Runtime.InteropServices.Guid("245CD8EB-3FED-412F-9E34-484AD51E0DB1")> _
Public Enum enuUnitType
    enuUnitPrice = 1
    enuUnitReturn = 2
End Enum

<System.Runtime.InteropServices.Guid("12A00941-631E-464A-9BD0-48A47298AD61")> _
Public Enum enuVBACompileProject
    enuCompileInvalid = 0
    enuCompileAll = 1
    enuCompileAllUserDefined = 2
    enuCompileAllUserDefinedGlobal = 3
    enuCompileAllLists = 4
    enuCompileAllStrategies = 5
    enuCompileAllColorCharts = 6
    enuCompileAllTradePlans = 7
    enuCompileAllSetups = 8
    enuCompileAllITS = 9
    enuCompileGlobal = 10
    enuCompileOuterloop = 11
    enuCompileUserDefined = 12
    enuCompileLists = 13
    enuCompileStrategies = 14
    enuCompileColorCharts = 15
    enuCompileTradePlans = 16
    enuCompileSetups = 17
    enuCompileOptionTargets = 18
    enuCompileTradeScopes = 19
    enuCompileDynamicTrends = 20
    enuCompileDSSSignalRanks = 21
    enuCompileDSSMarketFilters = 22
    enuCompileAlerts = 23
    enuCompileQuickIndicators = 24
    enuCompileITS = 25
    enuCompileWizard = 26
End Enum

<System.Runtime.InteropServices.Guid("C70FC745-F111-443E-B410-AA21B25D8A54")> _
Public Enum enuVotingStrategy
    enuVotingStrategyClassicOT
    enuVotingStrategySystemsOnly
    enuVotingStrategyARM2R2
    enuVotingStrategyARM2R3
    enuVotingStrategyARM2R4
End Enum

<System.Runtime.InteropServices.Guid("59AFC412-CB41-4996-99F5-4124153FC181")> _
Public Enum enuZOrder
    enuZOrderBack = 0
    enuZOrderMiddle = 1
    enuZOrderFront = 2
    enuZOrderFrontFront = 3
End Enum

<System.Runtime.InteropServices.Guid("A067057E-4B03-4B47-90DA-ACDFC6D2567B")> _
Public Enum enumNotifyPriority
    enuLowest = 0
    enuMedium = 1
    ''' <summary>
    ''' By value, enuHighest1 (3) ranks above enuHighest2 (2).
    ''' </summary>
    enuHighest2 = 2
    enuHighest1 = 3
End Enum

<System.Runtime.InteropServices.Guid("1BAB67B2-09E7-4C8E-895C-639AB32A2677")> _
Public Enum enumRunType
    enuPartialRun = 1
    enuFullRun = 2
End Enum

<System.Runtime.InteropServices.Guid("13536FEF-BD58-4F02-93DD-146A8B649453")> _
Public Enum enumShutdownMethod
    enuFileExit = 0
    enuExitOT = 1
    enuUnload = 2
    enuEnd = 3
    enuExitProcess = 4
    enuWMCLOSE = 5
End Enum

<System.Runtime.InteropServices.Guid("48CA737A-DFE2-4F98-8D81-3FB2F8AC18C1")> _
Public Enum enumVBAScriptType
    enuInvalid = 0
    enuIndicator = 1
    ''' <summary>
    ''' Aliases enuIndicator at 1, so a loop from enuStartEnum skips enuInvalid.
    ''' </summary>
    enuStartEnum = 1
    enuSystem = 2
    enuStop = 3
    enuFloatFunc = 4
    enuBoolFunc = 5
    enuTechFormula = 6
    enuColorChartsFunc = 7
    enuNamedFormulas = 8
    enuOmniPilot = 9
    enuFilter = 10
    enuTradePlans = 11
    enuMeasurement = 12
    enuSetupFunc = 13
    enuOptionTarget = 14
    enuTradeScopeFloat = 15
    enuTradeScopeBool = 16
    enuDynamicTrendFunc = 17
    enuDSSSignalRankFunc = 18
    enuDSSMarketFilterFunc = 19
    enuAlertFunc = 20
    enuQuickIndicator = 21
    enuITSFilter = 22
    enuITSRank = 23
    enuITSMarketState = 24
    enuSWMarketState = 25
    ''' <summary>
    ''' Aliases enuSWMarketState at 25, so enuStartEnum to enuEndEnum spans the 25 script kinds 1 to
    ''' 25 and excludes enuAny at 26; a new kind needs enuEndEnum and enuAny moved with it.
    ''' </summary>
    enuEndEnum = 25
    enuAny = 26
End Enum
