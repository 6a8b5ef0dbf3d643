' Declares the program's shared enumerations: named integer constants for chart zones and drawing,
' price fields, periodicities, orders, stops, signals, real-time status, reports and simulation
' settings. There are no methods or shared state, so each member's numeric value is the whole
' contract. Most types carry a fixed Guid attribute from System.Runtime.InteropServices, which
' keeps their identity constant when exported to COM. Some types are bit sets meant to be combined
' with Or and tested with And. The rest are ordinals whose values follow declaration order, so
' inserting or reordering a member renumbers every later one. A few types give two names the same
' value to mark the first and last of a range.
Imports System.Runtime.InteropServices

''' <summary>
''' Pattern Direction
''' </summary>
<Guid("80D17108-E815-4C34-AFC0-1872A9C0FA4A")>
Public Enum enuPatternDirection 'NOTE: Used to specify that the direction parameter is toolbar defined
    ''' <summary>
    ''' Every member is negative, from -1 down to -8, so no member equals zero or any positive
    ''' number.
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

''' <summary>
''' Profile Mode Enumeration
''' </summary>
<Guid("884BBBBA-3753-4DA9-9585-F96480CEE142")>
Public Enum enuProfileMode
    ''' <summary>
    ''' enuInvalid sits at -1, below the valid modes 0 to 2, so a test for a value of zero or more
    ''' separates the valid modes from the invalid marker.
    ''' </summary>
    enuInvalid = -1
    enuEOD = 0
    enuRT = 1
    enuTest = 2
End Enum

''' <summary>
''' Profile Type Enumeration
''' </summary>
<Guid("74506C01-2A56-417A-BDD3-662D42C61489")>
Public Enum enuProfileType
    ''' <summary>
    ''' Same layout as enuProfileMode: -1 marks invalid and the three real types run from 0 to 2.
    ''' </summary>
    enuInvalid = -1
    enuStocks = 0
    enuFutures = 1
    enuFunds = 2
End Enum

''' <summary>
''' Service Types Enumeration
''' </summary>
<Guid("F4E12490-42EF-4793-9146-8721A0CD42E3")>
Public Enum enuService
    ''' <summary>
    ''' The first three members are single bits (1, 2 and 4), so services combine with Or.
    ''' enuServiceAll is 65535 (&amp;HFFFF), which has all three bits set, so (enuServiceAll And
    ''' enuServiceIntraday) equals 2 and a check of any single bit against it succeeds.
    ''' </summary>
    enuServiceQuotes = 1
    enuServiceIntraday = 2
    enuServiceHistorical = 4
    enuServiceAll = 65535
End Enum

''' <summary>
''' Price Scale Position Enumeration
''' </summary>
<Guid("E4713112-1684-4B7B-9541-787D9DBBC602")>
Public Enum enuPriceScalePosition
    ''' <summary>
    ''' With implicit values, right is 0 and left is 1, so a zeroed field means the right side.
    ''' </summary>
    enuPriceScaleRight
    enuPriceScaleLeft
End Enum

''' <summary>
''' Plot Scale Enumeration
''' </summary>
<Guid("F924F1DA-8D12-425D-9B2E-48DD262DA9E6")>
Public Enum enuPlotScale
    ''' <summary>
    ''' Implicit values run from custom at 0 through price at 1 to volume at 2, so an unset value
    ''' reads as custom.
    ''' </summary>
    enuPlotScaleCustom
    enuPlotScalePrice
    enuPlotScaleVolume
End Enum

''' <summary>
''' Quotes Enumeration to:
''' 1. Extract value from data buffer.
''' 2. Identify settings for indicators.
''' </summary>
<Guid("28D7C3AE-EB95-4569-A33C-109984E0B5F9")>
Public Enum enuPrice
    ''' <summary>
    ''' No member has the value 0, so a zero-initialised enuPrice matches no named member. The
    ''' fields then run from 1 to 6 in open, high, low, close, volume, open interest order.
    ''' </summary>
    enuInvalid = -1

    enuOpen = 1
    enuHigh = 2
    enuLow = 3
    enuClose = 4
    enuVolume = 5
    enuOpenInterest = 6
End Enum

''' <summary>
''' Periodicity Enumeration
''' </summary>
<Guid("01996A3D-E29A-4EA2-A36A-0C57B9895CE1")>
Public Enum enuPeriodicity
    ''' <summary>
    ''' The periods from ticks to yearly run from 0 to 6. The chart types from -1 down to -7 are all
    ''' negative, so a sign test separates the two groups. enuPeriodInvalid at -100 stays clear of
    ''' both groups, and enuPeriodAll is &amp;HFF, that is 255.
    ''' </summary>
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


    enuPeriodAll = &HFF
End Enum


''' <summary>
''' Plot zone Enumeration
''' </summary>
<Guid("F41663B4-4B9D-4FDD-B0F0-962F445DB56B")>
Public Enum enuPCDChartZone
    ''' <summary>
    ''' None and SystemPlot are negative, the fixed areas run from 1 to 5, and enuNumPlotAreas is
    ''' 16.
    ''' </summary>
    enuChartZoneNone = -1
    enuChartZoneSystemPlot = -2
    enuChartZonePricePlot = 1
    enuChartZonePriceScale = 2
    enuChartZoneVolumePlot = 3
    enuChartZoneVolumeScale = 4
    enuChartZoneStops = 5
    enuNumPlotAreas = 16

    ''' <summary>
    ''' Plot N is 16 + N, starting one past enuNumPlotAreas. For example, enuChartZonePlot5 = 21 =
    ''' 16 + 5.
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

    ''' <summary>
    ''' Plot scale N is 32 + N, exactly 16 above the matching plot, so enuChartZonePlotScale5 = 37 =
    ''' enuChartZonePlot5 + 16. Both blocks hold 16 entries, the same number as enuNumPlotAreas.
    ''' </summary>
    enuChartZonePlotScale1 = 33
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
    ''' The remaining zones continue at 49, right after enuChartZonePlotScale16 at 48, and end at
    ''' 52.
    ''' </summary>
    enuChartZoneFibST = 49
    enuChartZoneFibMT = 50
    enuChartZoneFibLT = 51
    enuChartZoneChevron = 52

End Enum

''' <summary>
''' MoneyZone Enumeration
''' </summary>
Public Enum enuMoneyZoneBoundaries
    ''' <summary>
    ''' Unlike most types here, this one has no Guid attribute, so its COM identity is generated by
    ''' the runtime from the type name. Values are implicit, 0 to 3, with enuDefault as 0.
    ''' </summary>
    enuDefault
    enuWeekly
    enuMonthly
    enuQuartly
End Enum

''' <summary>
''' MoneyZone Historical ata Enumeration
''' </summary>
<Guid("9FE8E624-9B21-490D-8132-6BDEA85E5E9C")>
Public Enum enuMoneyZoneHistorical
    ''' <summary>
    ''' enuHistorical is 0, enuCurrent 1 and enuAll 2. enuAll is a plain ordinal, not the Or of the
    ''' other two, which would give 1.
    ''' </summary>
    enuHistorical
    enuCurrent
    enuAll
End Enum

''' <summary>
''' Optiontype issue cycles  Enumeration
''' </summary>
<Guid("C760E38F-3197-4ABA-8D29-1C649499D1C0")>
Public Enum enuOptionType
    ''' <summary>
    ''' enuUnknown is 0, so an unset value reads as unknown; the issue cycles follow as 1 to 3.
    ''' </summary>
    enuUnknown
    enuWeekly
    enuRegular
    enuQuarterly
End Enum


''' <summary>
''' Stop Type
''' </summary>
<Guid("8BED3FEB-A2E8-4900-AB36-17C02D447F8B")>
Public Enum enuStops
    ''' <summary>
    ''' Every value is a multiple of 16, so the low four bits are always zero; for example,
    ''' enuStopTrailPivot is 224 = 14 × 16. The values are not contiguous: 160 to 208, 288, and 464
    ''' to 480 are unassigned, and enuStopEndOfData stands apart at 496.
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

''' <summary>
''' enuInvalid is 0, so an unset value is invalid and the real calculation choices run from 1 to 3.
''' </summary>
<Guid("CDD9ADB8-D8B8-47A3-8CAA-B7B621845577")>
Public Enum enuNTBCalcPrice
    enuInvalid
    enuClose
    enuHighLow
    enuOpenHighLowClose
End Enum

''' <summary>
''' There is no Guid attribute here. None is 0, and each subtraction and division has separate AB
''' and BA members, so operand order is part of the chosen value rather than a separate setting.
''' </summary>
Public Enum enuSpreadOperation
    None
    Addition
    SubtractionAB
    SubtractionBA
    Multiplication
    DivisionAB
    DivisionBA
End Enum

''' <summary>
''' Values are implicit, 0 to 3, so BacketestEnd (0) is what an unset field holds.
''' </summary>
Public Enum enuPairRatioDateType ' PairRatioDateTo Global
    BacketestEnd
    FloatDate
    Current
    Dynamic
End Enum

''' <summary>
''' Values are implicit, 0 to 4, with PriceRatio as 0.
''' </summary>
Public Enum enuSymPairRatioMethod ' SymPairRatioMethod Global
    PriceRatio
    BetaRatio
    Division
    ATRRatio
    SDRRatio
End Enum

''' <summary>
''' Priority Enumeration
''' </summary>
<Guid("88A984D6-B1BD-4D56-8A8E-2E0C2DE6FFE0")>
Public Enum enuPriority
    ''' <summary>
    ''' Numbers rise from High (0) through Normal and Low to System (3), so sorting by value puts
    ''' High first.
    ''' </summary>
    enuPriorityHigh
    enuPriorityNormal
    enuPriorityLow
    enuPrioritySystem
End Enum

''' <summary>
''' Options Enumeration
''' </summary>
<Guid("F0689DDB-8ED0-49BF-B6BC-F7E9DAFC8C4C")>
Public Enum enuProcessRequire
    ''' <summary>
    ''' The first four members are single bits and ALL is 15, their Or (1 + 2 + 4 + 8). The bits
    ''' from 16 upward lie outside ALL, so (ALL And AllowOnlyOnce) is 0 and they must be added with
    ''' Or separately; for example, ALL Or NoUserInteraction is 143.
    ''' </summary>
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
''' <summary>
''' Options Enumeration
''' </summary>
<Guid("BC556271-A27D-4971-87A5-36097E611EFA")>
Public Enum enuMode
    ''' <summary>
    ''' STARTUP_MODE is pinned at 0 and the rest follow in order, so HOT_STRATEGY_FINDER_MODE is 11.
    ''' Adding a mode anywhere but at the end shifts every later value.
    ''' </summary>
    STARTUP_MODE = 0
    REAL_MODE
    LAB_MODE
    GAME_MODE
    AUTO_MODE
    WELCOME_MODE
    MARKET_MODE
    SIGNALS_MODE
    TRADES_MODE
    REMOTE_MODE
    SIMULATION_MODE
    HOT_STRATEGY_FINDER_MODE
End Enum
''' <summary>
''' Signals Enumeration
''' </summary>
<Guid("328BFD28-DBB9-4B45-AA94-96AFB0962575")>
Public Enum enuSignals
    ''' <summary>
    ''' These are single-bit flags declared out of numeric order, so combinations such as
    ''' enuSignalsLong Or enuSignalsExit (5) stay decodable. enuSignalsNone has no bits set, and the
    ''' bits from 8 through 256 are unused.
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

''' <summary>
''' Graph Modes Enumeration
''' </summary>
''' <remarks>Allocate numbers for legacy support</remarks>
<Guid("466A7B0E-599F-44C7-B807-0B758FCD737C")>
Public Enum enuPCDGraphMode
    ''' <summary>
    ''' Each mode has an explicit, unique value from 0 to 32, so a new mode can be appended at 33
    ''' without changing any existing value.
    ''' </summary>
    enuGraphModeNone = 0
    enuGraphModeLine = 1
    enuGraphModeSupport = 2
    enuGraphModeSegment = 3
    enuGraphModeRay = 4
    enuGraphModeText = 5 ' StaticLabel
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


''' <summary>
''' Pattern Power in the UI
''' </summary>
''' <remarks>The ToolBar defined value must be set to -1</remarks>
<Guid("36D2618B-D054-4649-B7C1-85DED10B5054")>
Public Enum enuPatternPower
    ''' <summary>
    ''' enuPatternPowerOff is pinned at 0, so the implicit levels follow as 1 through 5 and each
    ''' member's number equals its level.
    ''' </summary>
    enuPatternPowerToolbarDefined = -1
    enuPatternPowerOff = 0
    enuPatternPower1
    enuPatternPower2
    enuPatternPower3
    enuPatternPower4
    enuPatternPower5
End Enum

''' <summary>
''' Pivot point type
''' </summary>
<Guid("58BBDE23-D23B-4AAD-83C8-59227A8F977E")>
Public Enum enuPivotPointType
    ''' <summary>
    ''' enuAny is 2, a separate value, not the Or of peak (0) and valley (1).
    ''' </summary>
    enuPeak = 0
    enuValley = 1
    enuAny = 2
End Enum


<Guid("9A8FE6DB-12B5-4624-86C6-BDC90133CDF2")>
Public Enum enuPCDDrawMode
    ''' <summary>
    ''' Starting at 1, the implicit values run up to enuDrawWhite = 16, in the same order and
    ''' numbering as the Windows GDI binary raster-operation codes from R2_BLACK to R2_WHITE.
    ''' </summary>
    enuDrawBlack = 1
    enuDrawNotMergePen
    enuDrawMaskNotPen
    enuDrawNotCopyPen
    enuDrawMaskPenNot
    enuDrawNot
    enuDrawXorPen
    enuDrawNotMaskPen
    enuDrawMaskPen
    enuDrawNotXorPen
    enuDrawNop
    enuDrawMergeNotPen
    enuDrawCopyPen
    enuDrawMergePenNot
    enuDrawMergePen
    enuDrawWhite
End Enum

''' <summary>
''' Type P & F or Line to indicate
''' </summary>
<Guid("830271DA-30F2-42F7-8951-65ED09C4564A")>
Public Enum enuPlotType
    ''' <summary>
    ''' enuNumPlotTypes is 8, equal to the number of members before it (0 to 7). A new plot type
    ''' must be inserted before it for that to stay true.
    ''' </summary>
    enuPlotTypeNone
    enuPlotTypeSystem
    enuPlotTypeIndicator
    enuPlotTypeFilter
    enuPlotTypeStops
    enuPlotTypePatterns
    enuPlotTypeTradePlans
    enuPlotTypeMeasurement
    enuNumPlotTypes
End Enum

<Guid("1F5642EA-EAB2-42B8-BE0D-4091D822CB21")>
Public Enum enuPriceUnit
    ''' <summary>
    ''' enuPriceUnitNone is 0, the value of an unset field, and ATR, percent and points follow as 1
    ''' to 3.
    ''' </summary>
    enuPriceUnitNone
    enuPriceUnitATR
    enuPriceUnitPercent
    enuPriceUnitPoints
End Enum

<Guid("49C50FA9-7170-4EB6-9841-52928CDE1487")>
Public Enum enuPositionUnit
    ''' <summary>
    ''' enuDollars is 0, so an unset unit means dollars.
    ''' </summary>
    enuDollars
    enuShares
End Enum

<Guid("5060C43D-8EAE-44F4-94C1-C982079CD904")>
Public Enum enuMoneyZoneUnit
    ''' <summary>
    ''' None is 0, and the three real units follow as 1 to 3.
    ''' </summary>
    enuMoneyZoneUnitNone
    enuMoneyZoneUnitTicksPerIncrement
    enuMoneyZoneUnitPointsPerIncrement
    enuMoneyZoneUnitIncrements
End Enum

<Guid("CDD32713-82C9-48C0-B2A9-97DB9599A7A5")>
Public Enum enuOrderTimeFrame
    ''' <summary>
    ''' Values start at 1, so 0 matches no time frame.
    ''' </summary>
    enuOrderTimeFrameGoodForDay = 1
    enuOrderTimeFrameGoodTillCancelled = 2
    enuOrderTimeFrameGoodForDayAfterHours = 3
    enuOrderTimeFrameGoodTillCancelledAfterHours = 4
    enuOrderTimeFrameImmediateOrCancel = 5
End Enum

<Guid("F442E647-6CF0-44AA-B184-3CD53E264F82")>
Public Enum enuOrderTransactions
    ''' <summary>
    ''' Values start at 1, with enuOrderTransactionsNone at 5 rather than 0, so a zeroed value
    ''' matches no member.
    ''' </summary>
    enuOrderTransactionsBuy = 1
    enuOrderTransactionsSell = 2
    enuOrderTransactionsSellShort = 3
    enuOrderTransactionsCover = 4
    enuOrderTransactionsNone = 5
    enuOrderTransactionsInLong = 6
End Enum

<Guid("4BA0175F-A237-44BE-B169-FF1A19EDAA55")>
Public Enum enuOrderModification
    ''' <summary>
    ''' Success is 0, so any non-zero result is not a success.
    ''' </summary>
    enuOrderModificationSuccess
    enuOrderModificationUnknownError
    enuOrderModificationAlreadyExecuted
    enuOrderModificationUnknownOrder
End Enum

<Guid("333E6F16-E473-4A14-9F7C-AB658FFB875E")>
Public Enum enuPlaceOrderResult
    ''' <summary>
    ''' Success is 0, but the pending and pre-submitted states (8 to 10) are also non-zero, so a
    ''' non-zero result does not by itself mean the order failed.
    ''' </summary>
    enuPlaceOrderResultSuccess
    enuPlaceOrderResultUnknownError
    enuPlaceOrderResultUnknownSymbol
    enuPlaceOrderResultNotEnoughMoney
    enuPlaceOrderResultInvalidOrder
    enuPlaceOrderResultCantShort
    enuPlaceOrderResultNotUpTick
    enuPlaceOrderResultRejected
    enuPlaceOrderResultPendingSubmit
    enuPlaceOrderResultPendingCancel
    enuPlaceOrderResultPreSubmitted
End Enum

''' <summary>
''' Values start at 1 and increment, so enuRTAskTime is 22; moving a member renumbers all later
''' ones.
''' </summary>
<Guid("DA36CA05-8844-4950-B9B4-84C391D2F564")>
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

''' <summary>
''' Reports types
''' </summary>
<Guid("98D1CC4D-6714-4E53-92C7-61B1826BA91A")>
Public Enum enuReportTypes
    ''' <summary>
    ''' Each value comes from its position, running from 0 for enuStrategyPerformanceDetail to 21
    ''' for enuPatternReport, which is why the order matters.
    ''' </summary>
    enuStrategyPerformanceDetail 'Do not change order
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
    enuPatternReport
End Enum

''' <summary>
''' Parameter Type
''' </summary>
<Guid("F6641893-9850-4773-B84D-DAF040911CA6")>
Public Enum enuParamType
    ''' <summary>
    ''' Implicit values run from Float at 0 to Plot at 6.
    ''' </summary>
    enuParamTypeFloat
    enuParamTypeInteger
    enuParamTypeBoolean
    enuParamTypeString
    enuParamTypeEnum
    enuParamTypePeriod
    enuParamTypePlot
End Enum

''' <summary>
''' Plot Palette Enumeration
''' </summary>
<Guid("6E61127B-CC79-4BE7-BD94-6EAC5895F9B8")>
Public Enum enuPCDPalette
    ''' <summary>
    ''' Implicit values run from 0 to 30 (enuPalSysBlue); enuPalSysplot1 to enuPalSysplot5 are 10 to
    ''' 14.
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
    enuPalGraphText
    enuPalGraphLine
    enuPalGraphAlert
    enuPalGraphEights
    enuPalSysGenEntry
    enuPalSysGenExit
    enuPalSysConfirmEntry
    enuPalSysConfirmExit
    enuPalSysBlue
End Enum

''' <summary>
''' Mouse Button Enumeration
''' </summary>
<Guid("0A43ED64-5C4C-4195-9FA6-B7CEFF04F375")>
Public Enum enuMouseButtons
    ''' <summary>
    ''' Each button is a single bit, so a state with left and right both pressed is 3.
    ''' </summary>
    enuLeftButton = 1
    enuRightButton = 2
    enuMiddleButton = 4
End Enum

''' <summary>
''' MousePointer Enumeration
''' </summary>
<Guid("4E640B4B-5350-4658-93DD-9C5FAB6CADF4")>
Public Enum enuMousePointers
    ''' <summary>
    ''' The values are explicit, so the unsorted declaration order has no effect. Together they
    ''' cover every number from 0 to 15, with enuCustom apart at 99.
    ''' </summary>
    enuArrow = 1
    enuArrowHourGlass = 13
    enuArrowQuestion = 14
    enuCrossHair = 2
    enuCustom = 99
    enuDefault = 0
    enuHourGlass = 11
    enuIBeam = 3
    enuIconPointer = 4
    enuNoDrop = 12
    enuSizeAll = 15
    enuSizeNESW = 6
    enuSizeNS = 7
    enuSizeNWSE = 8
    enuSizePointer = 5
    enuSizeWE = 9
    enuUpArrow = 10
End Enum

''' <summary>
''' Both is 0, so an unset direction means both.
''' </summary>
<Guid("7D322266-686B-4318-8D44-C51191F1DF27")>
Public Enum enuSignalAlertDirections
    Both
    SigLong
    SigShort
End Enum

''' <summary>
''' Real-Time Startup Enumeration
''' </summary>
<Guid("7DACCF95-2358-4EA6-A6FA-77680B742D8C")>
Public Enum enuRTStartup
    ''' <summary>
    ''' enuAlways is 0, the value of an unset setting.
    ''' </summary>
    enuAlways
    enuRTProfile
    enuManual
End Enum

''' <summary>
''' Symbol Class flags
''' </summary>
<Guid("174D8AA5-60C7-44DF-9948-84781C944684")>
Public Enum enuSymbolClass
    ''' <summary>
    ''' enuInvalid is 0 (no bits), and the others are single bits from 1 to 8, so a symbol that is
    ''' both an ETF and optionable is 12.
    ''' </summary>
    enuInvalid = 0
    enuDefault = 1
    enuGroup = 2
    enuETF = 4
    enuOptionable = 8
End Enum




''' <summary>
''' Neural Network Pass types
''' </summary>
<Guid("55C64112-D1A2-4DB5-AB32-FF7D72813E61")>
Public Enum enuNeuralNetworkPass
    ''' <summary>
    ''' Implicit values run from 0 to 5 in the order listed.
    ''' </summary>
    enuAnalyze
    enuCollectDataInitialize
    enuCollectData
    enuCollectDataFinalize
    enuTrain
    enuTrainPerSymbol
End Enum


''' <summary>
''' Portfolio Simulation Type
''' </summary>
<Guid("5BF208AF-8075-4450-B5A8-98F28632A992")>
Public Enum enuSimulationPeriod
    ''' <summary>
    ''' enuBoth is 2, not the Or of BackTest and ForwardTest, which would be 1.
    ''' </summary>
    enuBackTest = 0
    enuForwardTest = 1
    enuBoth = 2
    enuDateRange = 3
End Enum

''' <summary>
''' Portfolio Simulation compare fields
''' </summary>
<Guid("138925BD-24FF-47DC-A5AD-FE9E25B66F77")>
Public Enum enuPortSimCompareField
    ''' <summary>
    ''' enuNone and enuStart share 0, and enuStrategy and enuEnd share 16, so the range enuStart to
    ''' enuEnd covers 17 values. Because of these shared values, formatting 0 or 16 as text may
    ''' yield either name.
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

''' <summary>
''' Type of Symbol
''' </summary>
Public Enum enuSymbolType
    ''' <summary>
    ''' There is no Guid attribute here; values are explicit, 0 to 2.
    ''' </summary>
    enuSymbolTypeStock = 0
    enuSymbolTypeFutures = 1
    enuSymbolTypeIndex = 2
End Enum

''' <summary>
''' Enumerates the "default" ordering of data points (for histograms, etc.).
''' </summary>
<Guid("ED7E5A84-4CB5-4623-BAF5-9C59BD94E8C8")>
Public Enum enuSortType
    ''' <summary>
    ''' Implicit values run from 0 to 2.
    ''' </summary>
    enuDataSingle 'ordered symbols
    enuDataInteger 'ordered numbers
    enuDataString 'ordered strings
End Enum

''' <summary>
''' Strategy optimization setting
''' </summary>
<Guid("F28639FC-495C-4333-8873-83A76DE5E8E7")>
Public Enum enuStrategyOptimizationType
    ''' <summary>
    ''' enuAny is 0, so an unset setting reads as enuAny.
    ''' </summary>
    enuAny
    enuNonOptimized
    enuOptimized
End Enum

''' <summary>
''' Strategy exit preference setting
''' </summary>
<Guid("94D1BC35-F4DE-45E6-8272-FE11574C07EC")>
Public Enum enuStrategyExitType
    ''' <summary>
    ''' As in enuStrategyOptimizationType, enuAny is 0, the value of an unset setting.
    ''' </summary>
    enuAny
    enuMechanical
    enuNextPivotPoint
End Enum

''' <summary>
''' Scan list to use
''' </summary>
<Guid("AC574391-6AB7-4363-A6EE-DE3D4A952E8A")>
Public Enum enuScanList
    ''' <summary>
    ''' Implicit values run from enuScanListAll at 0 to enuScanListFocusList at 4.
    ''' </summary>
    enuScanListAll
    enuScanListCurrent
    enuScanListMySymbols
    enuScanListSpecific
    enuScanListFocusList
End Enum
''' <summary>
''' Seasonality chart periodicity
''' </summary>
<Guid("F10F398D-08ED-4762-B042-BBE84F603B5C")>
Public Enum enuSeasonalityPeriodicity
    ''' <summary>
    ''' Implicit values run from Quarterly at 0 to HourOfDay at 7.
    ''' </summary>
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
''' Chart frequency version
''' </summary>
<Guid("3FF21DCA-5196-4C1A-8F02-501960346B82")>
Public Enum enuSeasonalityFloatingPeriod
    ''' <summary>
    ''' Implicit values run from Yearly at 0 to Daily at 4.
    ''' </summary>
    enuYearly
    enuQuarterly
    enuMonthly
    enuWeekly
    enuDaily
End Enum

<Guid("DA782B78-ABF9-40A8-9645-6ED185F9D3AB")>
Public Enum enuRecalcChart
    ''' <summary>
    ''' enuRecalcChartAll is 3, the Or of SystemPlot (1) and Refresh (2), so testing it with And
    ''' against either bit succeeds.
    ''' </summary>
    enuRecalcChartSystemPlot = 1
    enuRecalcChartRefresh = 2
    enuRecalcChartAll = 3
End Enum

<Guid("6156EE3D-3A46-44EA-8F89-88BC75608DC4")>
Public Enum enuSectorPlacement
    ''' <summary>
    ''' enuAuto is 0, the value of an unset placement.
    ''' </summary>
    enuAuto
    enuMaxRows
    enuMaxCols
End Enum

<Guid("4BEE5753-25B5-4078-BA46-FFF2F294CB95")>
Public Enum enuModelingDataUpdate
    ''' <summary>
    ''' enuInvalid is 0, so an unset value is invalid.
    ''' </summary>
    enuInvalid
    enuOnFirstUse
    enuOpenProfile
    enuManual
End Enum

''' <summary>
''' This enum is backed by Short rather than Integer; its values run from 0 to 12 (enuGraphPoints).
''' </summary>
<Guid("4DB5BF07-92E9-428A-A546-A555EACAF760")>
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

''' <summary>
''' Values run from 0 to 9. Some names repeat those in enuOutRangeProp, but the numbers differ:
''' enuLinePropPrice1 is 6 here and 5 there.
''' </summary>
<Guid("B2D05120-778F-4CC4-B7EC-8ADCB8CBCCFB")>
Public Enum enuPitchforkProp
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

<Guid("C7FE5378-2382-4CAA-AD04-2F06F02E05CB")>
Public Enum enuNSTimeZone
    ''' <summary>
    ''' enuTZFirst and enuTZSystem share 0, and enuTZLast and enuTZTonga share 74, so enuTZFirst to
    ''' enuTZLast spans 75 zones; enuTZInvalid at -1 lies outside that range.
    ''' </summary>
    enuTZInvalid = -1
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
    enuTZLast = 74
End Enum

<Guid("875519AB-2B41-420E-931D-2D4127B921CB")>
Public Enum enuRTStatusCode
    ''' <summary>
    ''' enuRTNotInitialized is 0 and enuRTSuccess is 1, so a zeroed status means not initialized,
    ''' not success. enuRTFailure is -1, and the other outcomes run from 2 to 14.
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

<Guid("A7720AAC-3647-4D6B-A03B-0E12ACC49616")>
Public Enum enuReleaseType
    ''' <summary>
    ''' Explicit values run from 0 to 4 in the order alpha, beta, autobuild, pre-release, official.
    ''' </summary>
    ALPHARELEASE = 0
    BETARELEASE = 1
    AUTOBUILD = 2
    PRERELEASE = 3
    OFFICIALRELEASE = 4
End Enum


#Region "---SignalTrend---"

#End Region
