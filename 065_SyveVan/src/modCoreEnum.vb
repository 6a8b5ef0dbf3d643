Option Explicit On
Option Strict On

Imports System
Imports System.Runtime.InteropServices
<Guid("D0FB5559-836F-4C99-A717-941E857730C6")> _
Public Enum enuProfileMode
  ''' <summary>
  ''' Members after enuInvalid continue from -1, so enuEOD is 0, enuRT 1 and enuTest 2; an
  ''' unassigned variable reads as enuEOD, not enuInvalid.
  ''' </summary>
  enuInvalid = -1
  enuEOD
  enuRT
  enuTest
End Enum

<Guid("A4CA60DC-67B5-479F-B765-78D1F6FB65B9")> _
Public Enum enuProfileType
  ''' <summary>
  ''' Same numbering: enuStocks is 0, enuFutures 1 and enuFunds 2, so the default 0 is enuStocks.
  ''' </summary>
  enuInvalid = -1
  enuStocks
  enuFutures
  enuFunds
End Enum

<Guid("9F81F524-F765-4BE8-8C6C-BF0F3CF41F88")> _
Public Enum enuRTStatusCode
  ''' <summary>
  ''' 0 is NotInitialized, so a fresh status reads as not initialized rather than failed.
  ''' </summary>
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

<Guid("40A70E6B-AA4A-4E52-881D-26A42BB2B91A")> _
Public Enum enuPlotType
  enuPlotTypeNone = 0
  enuPlotTypeSystem
  enuPlotTypeIndicator
  enuPlotTypeFilter
  enuPlotTypeStops
  enuPlotTypePatterns
  enuPlotTypeTradePlans
  enuPlotTypeMeasurement
  ''' <summary>
  ''' Counts the members before it (0 to 7 gives 8), so it must stay last.
  ''' </summary>
  enuNumPlotTypes
End Enum

<Guid("BAF5A025-8CC6-40F7-B0C0-F43BD8FE35D4")> _
Public Enum enuPatternDirection
  ''' <summary>
  ''' No member is 0, so an unassigned variable holds none of these directions.
  ''' </summary>
  enuLongCurrent = -1
  enuLongRecent = -2
  enuLongDistant = -3
  enuShortCurrent = -4
  enuShortRecent = -5
  enuShortDistant = -6
  enuNone = -7
  enuBoth = -8
End Enum

<Guid("922BFAB2-0A16-4AFE-AAC9-9A896C3A00A7")> _
Public Enum enuMousePointers
  enuDefault
  enuArrow
  enuCrossHair
  enuIBeam
  enuIconPointer
  enuSizePointer
  enuSizeNESW
  enuSizeNS
  enuSizeNWSE
  enuSizeWE
  enuUpArrow
  enuHourGlass
  enuNoDrop
  enuArrowHourGlass
  enuArrowQuestion
  enuSizeAll
  ''' <summary>
  ''' The members above count 0 to 15 by position; enuCustom is pinned at 99 and does not move when
  ''' entries are inserted.
  ''' </summary>
  enuCustom = 99
End Enum

<Guid("AEFAD20B-F818-4A64-B9C6-295D9F32D7F4")> _
Public Enum enuNSTimeZone
  enuTZInvalid = -1
  ''' <summary>
  ''' enuTZFirst and enuTZLast bound the range for loops; 0 to 74 covers 75 zones, and enuTZFirst
  ''' shares 0 with enuTZSystem.
  ''' </summary>
  enuTZFirst = 0
  enuTZSystem = 0
  enuTZDateline = 1
  enuTZSamoa = 2
  enuTZHawaiian = 3
  enuTZAlaskan = 4
  enuTZPacific = 5
  enuTZMountain = 6
  enuTZUSArizona = 7
  enuTZCanadaCentral = 8
  enuTZCentral = 9
  enuTZMexico = 10
  enuTZCentralAmerica = 11
  enuTZEastern = 12
  enuTZSAPacific = 13
  enuTZUSIndiana = 14
  enuTZAtlantic = 15
  enuTZSAWestern = 16
  enuTZPacificSA = 17
  enuTZNewfoundland = 18
  enuTZESouthAmerica = 19
  enuTZSAEastern = 20
  enuTZGreenland = 21
  enuTZMidAtlantic = 22
  enuTZAzores = 23
  enuTZCapeVerde = 24
  enuTZGMT = 25
  enuTZGreenwich = 26
  enuTZCentralEurope = 27
  enuTZRomance = 28
  enuTZCentralEuropean = 29
  enuTZWEurope = 30
  enuTZWCentralAfrica = 31
  enuTZSouthAfrica = 32
  enuTZEEurope = 33
  enuTZGTB = 34
  enuTZIsrael = 35
  enuTZEgypt = 36
  enuTZFLE = 37
  enuTZEAfrica = 38
  enuTZRussian = 39
  enuTZIran = 40
  enuTZCaucasus = 41
  enuTZArab = 42
  enuTZArabian = 43
  enuTZArabic = 44
  enuTZAfghanistan = 45
  enuTZWestAsia = 46
  enuTZEkaterinburg = 47
  enuTZIndia = 48
  enuTZNepal = 49
  enuTZSriLanka = 50
  enuTZCentralAsia = 51
  enuTZNCentralAsia = 52
  enuTZMyanmar = 53
  enuTZSEAsia = 54
  enuTZNorthAsia = 55
  enuTZNorthAsiaEast = 56
  enuTZTaipei = 57
  enuTZWAustralia = 58
  enuTZChina = 59
  enuTZSingapore = 60
  enuTZTokyo = 61
  enuTZYakutsk = 62
  enuTZKorea = 63
  enuTZCenAustralia = 64
  enuTZAUSCentral = 65
  enuTZAUSEastern = 66
  enuTZWestPacific = 67
  enuTZVladivostok = 68
  enuTZTasmania = 69
  enuTZEAustralia = 70
  enuTZCentralPacific = 71
  enuTZFiji = 72
  enuTZNewZealand = 73
  enuTZTonga = 74
  ''' <summary>
  ''' This must equal the last real zone (enuTZTonga, 74); a zone added after Tonga needs this
  ''' raised too.
  ''' </summary>
  enuTZLast = 74
End Enum

<Guid("5881CD80-64AD-4A87-8B1C-58FC5F45C354")> _
Public Enum enuSimulationPeriod
  enuBackTest
  enuForwardTest
  enuBoth
  enuDateRange
End Enum

<Guid("86EEEEE5-3F35-4FE5-A291-6E43295C437A")> _
Public Enum enuStrategyOptimizationType
  enuAny = 0
  enuNonOptimized = 1
  enuOptimized = 2
End Enum

<Guid("633D02BE-4EE0-4735-849D-DCD708296A87")> _
Public Enum enuStrategyExitType
  enuAny = 0
  enuMechanical = 1
  enuNextPivotPoint = 2
End Enum

<Guid("601EB69C-EA56-4C33-AC23-97F1AFDA416A")> _
Public Enum enuNeuralNetworkPass
  enuAnalyze
  enuCollectDataInitialize
  enuCollectData
  enuCollectDataFinalize
  enuTrain
  enuTrainPerSymbol
End Enum

<Guid("F9294F30-CF2C-48C9-A7F6-887C1409F539")> _
Public Enum enuPlotScale
  enuPlotScaleCustom
  enuPlotScalePrice
  enuPlotScaleVolume
End Enum

<Guid("22F634A6-5ED1-482B-91E6-57EC30BB95F8")> _
Public Enum enuPCDGraphMode '[eventvalue]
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
End Enum

<Guid("A6179771-766E-4316-B789-352059061B14")> _
Public Enum enuSignals
  ''' <summary>
  ''' Each member is a separate bit; they are listed out of numeric order, and 8 to 256 are unused.
  ''' Example: enuSignalsLong Or enuSignalsPendingExit = 2049.
  ''' </summary>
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
End Enum

Public Enum enuSpreadOperation
  None = 0
  Addition = 1
  ''' <summary>
  ''' Numbering continues from Addition, so SubtractionAB is 2 through DivisionBA at 6.
  ''' </summary>
  SubtractionAB
  SubtractionBA
  Multiplication
  DivisionAB
  DivisionBA
End Enum

Public Enum enuSymPairRatioMethod
  PriceRatio
  BetaRatio
  Division
  ATRRatio
  SDRRatio
End Enum

Public Enum enuPairRatioDateType
  BacketestEnd = 0
  FloatDate = 1
  Current = 2
  Dynamic = 3
End Enum

<Guid("A5A4A075-4BE4-4122-99B7-63B0408B7169")> _
Public Enum enuPeriodicity
  ''' <summary>
  ''' Values below 0 are bar types not tied to clock intervals, and enuPeriodInvalid sits at -100,
  ''' away from them. Minutes to Yearly run 1 to 6 from shortest to longest.
  ''' </summary>
  enuPeriodInvalid = -100
  enuPeriodPointAndFigure = -6
  enuPeriodRenko = -5
  enuPeriodKagi = -4
  enuPeriodThreeLineBreak = -3
  enuPeriodRange = -2
  enuPeriodVolume = -1
  enuPeriodTicks = 0 'No longer supported, included only for 2QuoteReader(s)
  enuPeriodMinutes = 1
  enuPeriodDaily
  enuPeriodWeekly
  enuPeriodMonthly
  enuPeriodQuarterly
  enuPeriodYearly
  enuPeriodAll = 255
End Enum

<Guid("FAD25F5F-2304-41D0-B4A5-6111388DFC2B")> _
Public Enum enuOrderModification '[eventvalue]
  enuOrderModificationSuccess = 0
  enuOrderModificationUnknownError = 1
  enuOrderModificationAlreadyExecuted = 2
  enuOrderModificationUnknownOrder = 3
End Enum

<Guid("3934CA97-80DF-47F5-BCE8-CC6B7250B4B5")> _
Public Enum enuOrderTimeFrame
  enuOrderTimeFrameGoodForDay = 1
  enuOrderTimeFrameGoodTillCancelled = 2
  ' There is no notion of after hours for a real time session, so map
  ' to GTD instead of GTC for afterhours order.
  enuOrderTimeFrameGoodForDayAfterHours = 3
  enuOrderTimeFrameGoodTillCancelledAfterHours = 4
  enuOrderTimeFrameImmediateOrCancel = 5
End Enum

<Guid("E31A2821-724B-42EA-BB41-748AC63A1C58")> _
Public Enum enuPlaceOrderResult '[eventvalue]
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

<Guid("B6F7952C-A150-429C-A7AE-5CD99A179ED3")> _
Public Enum enuOrderTransactions '[eventvalue]
  ''' <summary>
  ''' Numbering starts at 1 and enuOrderTransactionsNone is 5, so an unassigned variable (0) matches
  ''' no member.
  ''' </summary>
  enuOrderTransactionsBuy = 1
  enuOrderTransactionsSell = 2
  enuOrderTransactionsSellShort = 3
  enuOrderTransactionsCover = 4
  enuOrderTransactionsNone = 5
  enuOrderTransactionsInLong = 6 'So sims doesn't keep flip-flopping
End Enum

<Guid("C03BD1D9-8BC2-4630-A96C-7FC7BB37E009")> _
Public Enum enuOutRangeProp As Short
  enuLinePropStyle
  enuLinePropWidth
  enuLinePropColor
  enuLinePropDate1
  enuLinePropDate2
  enuLinePropPrice1
  enuLinePropPrice2
  enuLinePropPriceR1
  enuLinePropPriceR2
  enuLinePropTag
  enuLinePropAlert
  enuLinePropAlertEnabled
  enuGraphPoints
End Enum

<Guid("4A8001C8-0478-456A-BEC4-A97EDFB3359C")> _
Public Enum enuPitchforkProp
  ''' <summary>
  ''' Several names match enuOutRangeProp but the values differ (enuLinePropPrice1 is 6 here and 5
  ''' there), so always qualify them with the enum type.
  ''' </summary>
  enuLinePropLineWidth
  enuLinePropLineColor
  enuLinePropLinetyle
  enuLinePropDate1
  enuLinePropDate2
  enuLinePropDate3
  enuLinePropPrice1
  enuLinePropPrice2
  enuLinePropPrice3
  enuLinePropTag
End Enum

<Guid("1875A474-EBFC-4B41-9193-54EB3254A9C1")> _
Public Enum enuPrice
  ''' <summary>
  ''' 0 is skipped: enuOpen is 1 and enuOpenInterest is 6.
  ''' </summary>
  enuInvalid = -1
  enuOpen = 1
  enuHigh
  enuLow
  enuClose
  enuVolume
  enuOpenInterest
End Enum

<Guid("56CA027A-0FBE-48EF-AD16-EF3590F7E3E3")> _
Public Enum enuPositionUnit
  enuDollars = 0
  enuShares
End Enum

<Guid("8DAB4F8A-2713-4AD4-BDFD-CB17A4B14FBB")> _
Public Enum enuPriority
  ''' <summary>
  ''' High is 0 and Low is 2; enuPrioritySystem comes after Low at 3.
  ''' </summary>
  enuPriorityHigh = 0
  enuPriorityNormal = 1
  enuPriorityLow = 2
  enuPrioritySystem = 3
End Enum

<Guid("DC663151-D6EA-4B47-A7B5-C8BFE007E182")> _
Public Enum enuRTStatistic
  enuRTOpen = 1
  enuRTHigh 'Use Avg
  enuRTLow 'Use Avg
  enuRTLast 'Use Avg
  enuRTPrevClose
  enuRTBid
  enuRTAsk
  enuRTVolume 'Use Sum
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

<Guid("B4505BB0-C1C1-4FCB-BD4E-5C15D51E6F79")> _
Public Enum enuPortSimCompareField
  ''' <summary>
  ''' enuNone and enuStart share 0, and enuEnd shares 16 with enuStrategy. A loop from enuStart to
  ''' enuEnd visits 17 fields, so a new field needs enuEnd moved.
  ''' </summary>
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

' This enum is used by the system plotting code
<Guid("2904E0DE-8F58-44CC-A9F2-012483446C7A")> _
Public Enum enuStops
  ''' <summary>
  ''' Every value is a multiple of 16, so its low four bits are always zero; e.g. enuStopNBar is 336
  ''' = 21 × 16.
  ''' </summary>
  enuStopReversing = 16 '&H10
  enuStopSystemDefined = 32 '&H20
  enuStopFixedLoss = 48 '&H30
  enuStopLossPivot = 64 '&H40
  enuStopInactivity = 80 '&H50
  enuStopFixedProfit = 96 '&H60
  enuStopProfitPivot = 112 '&H70
  enuStopProfitTrail = 128 '&H80
  enuStopBreakEven = 144 '&H90
  enuStopTrailPivot = 224 '&HE0
  enuStopNextPivot = 240 '&HF0
  enuStopMovAvgXOver = 256 '&H100
  enuStop2MovAvgXOver = 272 '&H110
  enuStopEights = 304 '&H130
  enuStopUserDefined = 320 '&H140
  enuStopNBar = 336 '&H150
  enuStopTimeBoundary = 352
  enuStopOptionExpiration = 368
  enuStopPositionFixedLoss = 384
  enuStopPositionFixedProfit = 400
  enuStopPositionTrailing = 416
  enuStopTRADEPLAN = 432
  enuStopGENERATED = 448 '&H1C0
  enuStopEndOfData = 496 '&H1F0
End Enum

<Guid("E8F04D7A-E64B-41E9-939C-8A06D436C493")> _
Public Enum enuSortType
  enuDataSingle = 0
  enuDataInteger = 1
  enuDataString = 2
End Enum

' Flag values for enuSymbolType returns
<Guid("674BBB39-C9D4-433C-9BD4-8133A24D7945")> _
Public Enum enuSymbolType
  ''' <summary>
  ''' Values are consecutive integers from 1, not single bits: enuSymbolTypeStock Or
  ''' enuSymbolTypeFuture gives 7, which is enuSymbolTypeFutureSpread.
  ''' </summary>
  enuSymbolTypeInvalid = -1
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
  enuSymbolTypeOptionableEquityV2
End Enum

<Guid("AD415ABB-376D-48A9-8207-D402565660A6")> _
Public Enum enuSymbolClass
  ''' <summary>
  ''' These are separate bits, so a class can combine them, e.g. enuETF Or enuOptionable = 12.
  ''' </summary>
  enuInvalid = 0
  enuDefault = 1 '//Avail for all modes
  enuGroup = (1 << 1) '//Avail for all modes
  enuETF = (1 << 2) '//Avail for all modes but options
  enuOptionable = (1 << 3) 'Avail for all mode but options
End Enum

<Guid("E7E1BBA2-701A-4613-91D8-1672C5FE5A0F")> _
Public Enum enuProcessRequire
  None = 0

  NotInDataEvent = 1 << 0  'Process would NOT normally be allowed to start when the system is currently processing a data event
  NotInAnalysisEvent = 1 << 1 ' Process would NOT normally be allowed to start when the system is currently processing an analysis event
  SameProfile = 1 << 2 ' Process would normally only run if there is currently an open profile
  SameMode = 1 << 3 ' Process would normally only run if the current profile is in one of the EOD/RT Test/Tran/Opt modes

  ''' <summary>
  ''' ALL is 15 and covers only the first four bits; AllowDuringExiting and the later flags are
  ''' never part of it.
  ''' </summary>
  ALL = NotInDataEvent Or NotInAnalysisEvent Or SameProfile Or SameMode

  AllowDuringExiting = 1 << 4 ' Process would normally not be allowed to start while apcore is in a shutting down state
  AllowOnlyOnce = 1 << 5 ' Client is only allowed to queue this process once a process of this clients with the same process ID (and profile depending on the above) is already in the queue
  EmptyCallstack = 1 << 6 ' The call stack has to be empty before the process is launched (if false, postpones until stack is empty but does not prevent ) ' Renamed from RequiresEmptyCallstack
  NoUserInteraction = 1 << 7 ' Can not ask a user decision to handle this request because this request may be launch for unkwon reason while user is not in the application. Renamed from RequiresUserInteraction
  AlwaysRunThroughTheQueue = 1 << 8
End Enum


<Guid("980E664D-4549-4335-AD2D-6722D0A8552F")> _
Public Enum enuSymbolSource
  enuPortfolio
  enuSymbolList
  enuSymbol
End Enum

<Guid("FCE4A22E-70FE-4A71-B362-14D0E7A05EA6")> _
Public Enum enuSymbolCommand
  ''' <summary>
  ''' Bits 0 to 14, one per command; there is no zero member meaning "no command".
  ''' </summary>
  enuSymbolOnlyProcessIfExistingAsChart = (1 << 0) 'If the symbol is not an existing chart, then simply skip it, otherwise continue processing
  enuInterpretSymbolAsCommand = (1 << 1) 'If by itself, is the @ symbol, otherwise, is handled by the symbol interpreter to change the specific command(s) in the list.  asks specific questions
  enuSymbolCopyDataFields = (1 << 2)
  enuSymbolDownloadDataOnDemand = (1 << 3) 'Same as setting preferences to always download (this is just for this symbol).  If a connection is already made to the server, ignore this command
  enuSymbolDownloadDataForced = (1 << 4) 'Same as setting preferences to always download (this is just for this symbol).  Creates a new connection to the server for the download
  enuSymbolAnalyze = (1 << 5)
  enuSymbolRunStrategies = (1 << 6)
  enuSymbolRunPatterns = (1 << 7)
  enuSymbolAnalyzeForceBT = (1 << 8)
  enuSymbolAnalyzeAsNeeded = (1 << 9)
  enuSymbolCacheData = (1 << 10) 'When downloading data, also ask the server for RT data
  enuSymbolCalculateIndicatorColumns = (1 << 11) 'Allows for the calculation of enum values for all indicators in the selected group of strategies in the symbol processing overlay. Treated the same as enuSymbolAnalyze + enuSymbolRunStrategies
  enuSymbolCalculateEasyColumns = (1 << 12) 'Calculates easy columns only for the currently active symbol. The columns' values are stored into the chart file. Treated the same as enuSymbolAnalyze + enuSymbolRunStrategies + enuSymbolRunPatterns
  enuSymbolUpdateOptionChain = (1 << 13)  'Update the option chain data
  enuSymbolUpdateOptionModeledData = (1 << 14)  'Update the modeled prices
End Enum

<Guid("5FBAD233-1D76-4550-909D-761BA973EBC3")> _
Public Enum enuSymbolTestPriority
  enuPriorityChart = &H0
  enuPriorityManualTest = &H1
  enuPriorityTrain = &H2

  enuPriorityBulkChartPendingSignal = &H3
  enuPriorityBulkChartOpenTrade = &H4

  enuPriorityBulkPendingSignal = &H5
  enuPriorityBulkOpenTrade = &H6

  enuPriorityBulkChartNoPendingSignal = &H7
  enuPriorityBulkNewSignal = &H8

  enuPriorityBulk = &H9
End Enum

<Guid("904E01F9-D2E4-451B-9665-54ABF5D02925")> _
Public Enum enuOptionType
      ''' <summary>
      ''' Unknown is 0, the value of an unassigned variable.
      ''' </summary>
      enuUnknown
      enuWeekly
      enuRegular
      enuQuarterly
End Enum

<Guid("0CEB9279-8261-4380-8B9E-BB81F31B4888")> _
Public Enum enuRTStartup
  enuAlways = 0
  enuRTProfile = 1
  enuManual = 2
End Enum

<Guid("F55D9EDF-1C1A-487F-9CA1-D1A369AB9916")> _
Public Enum enuService
  enuServiceQuotes = 1
  enuServiceIntraday = 2
  enuServiceHistorical = 4
  ''' <summary>
  ''' 65535 sets all sixteen low bits, so it includes the three services above and any added up to
  ''' 32768.
  ''' </summary>
  enuServiceAll = 65535
End Enum
