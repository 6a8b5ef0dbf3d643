Imports System.Runtime.InteropServices

''' <summary>
''' Define the characteristic of a buy sell ratio
''' </summary>
''' <remarks></remarks>
<Guid("56E11411-1795-49BB-BF73-26D6C9B93744")> _
Public Enum enuSignalAlertDirections
    ''' <summary>
    ''' Any signal at all
    ''' </summary>
    ''' <remarks></remarks>
    Both = 0
    ''' <summary>
    ''' Long signals only
    ''' </summary>
    ''' <remarks></remarks>
    SigLong = 1
    ''' <summary>
    ''' short signals only
    ''' </summary>
    ''' <remarks></remarks>
    SigShort = 2
End Enum

<Guid("BF592894-67CB-4F39-987F-689C9EC65842")> _
Public Enum enuStrategyExitType
    ''' <summary>
    ''' Strategy exits on next pivot point or stop
    ''' </summary>
    ''' <remarks></remarks>
    enuAny = 0

    ''' <summary>
    ''' STrategy only exits on stop
    ''' </summary>
    ''' <remarks></remarks>
    enuMechanical
    ''' <summary>
    ''' strategy exits only on next pivot point
    ''' </summary>
    ''' <remarks></remarks>
    enuNextPivotPoint
End Enum

<Guid("AFB1C80D-D1A1-4A29-B54D-C5EF4230B992")>
Public Enum enuStrategyOptimizationType
    enuAny = 0
    enuNonOptimized
    enuOptimized
End Enum

<Guid("A27174D3-4C3D-49A1-AA72-D7BB128BAD77")>
Public Enum enuStops
    ''' <summary>
    ''' Codes step by &amp;H10 and are not bit flags. &amp;H30 equals &amp;H10 Or &amp;H20, so a
    ''' stop matches only on equality, not with And.
    ''' </summary>
    enuStopReversing = &H10 ' Reversing Stops
    enuStopSystemDefined = &H20 ' condition supposedly defined by the system itself
    enuStopFixedLoss = &H30 ' trail which does not follow higher than its original value + x% (long)
    enuStopLossPivot = &H40 ' trail which follow the last low pivot - y% (long)
    enuStopInactivity = &H50 ' exit after x number of days (last day candle close)
    enuStopFixedProfit = &H60 ' Entry price + x%
    enuStopProfitPivot = &H70 ' Current Pivot % away
    enuStopProfitTrail = &H80 ' Begin trailing after profit reaches x %, trail % away
    enuStopBreakEven = &H90 ' Entry price + fees/taxes
    ''' <summary>
    ''' Values &amp;HA0 to &amp;HD0 are unused, since the codes jump from &amp;H90 to &amp;HE0.
    ''' </summary>
    enuStopTrailPivot = &HE0 ' Pivot trend line
    enuStopNextPivot = &HF0 ' Pivot at next swing hi/lo
    enuStopMovAvgXOver = &H100 ' Moving average cross on Stop/LMT Basis
    enuStop2MovAvgXOver = &H110 ' second moving average cross on Stop/LMT Basis
    enuStopOptionStrike = &H120 ' option strike (for covered calls)
    enuStopEights = &H130
    enuStopUserDefined = &H140
    enuStopNBar = &H150
    enuStopTimeBoundary = &H160
    enuStopOptionExpiration = &H170
    enuStopPositionFixedLoss = &H180
    enuStopPositionFixedProfit = &H190
    enuStopPositionTrailing = &H1A0
    enuStopTRADEPLAN = &H1B0
    ''' <summary>
    ''' enuStopGENERATED at &amp;H1C0 is the last code before enuStopEndOfData at &amp;H1F0, which
    ''' leaves &amp;H1D0 and &amp;H1E0 free.
    ''' </summary>
    enuStopGENERATED = &H1C0
    '' End
    enuStopEndOfData = &H1F0
End Enum

''' <summary>
''' These are single-bit class flags, so a symbol can carry several; enuETF Or enuOptionable is
''' &amp;HC. enuInvalid is 0, with no bits set.
''' </summary>
<Guid("ABB801E3-250D-497E-BF27-F3E9852F2970")>
Public Enum enuSymbolClass
    enuInvalid = &H0
    enuDefault = &H1
    enuGroup = &H2
    enuETF = &H4
    enuOptionable = &H8
End Enum

''' <summary>
''' Implicit values are enuPeak 0, enuValley 1 and enuAny 2. enuAny is its own code, not Peak Or
''' Valley.
''' </summary>
<Guid("E5334729-BE02-4457-9C0E-16CA654CD29A")>
Public Enum enuPivotPointType
    enuPeak = 0
    enuValley
    enuAny
End Enum

<Guid("74CDE2E4-F67D-4294-B297-8E483B058C1D")>
Public Enum enuTerm
    ''' <summary>
    ''' Only enuTermNone is negative. A default-initialised value is 0, which is enuTermShort, not
    ''' none.
    ''' </summary>
    enuTermNone = -1
    enuTermShort
    enuTermMedium
    enuTermLong
End Enum

''' <summary>
''' Each member is its own bit, so signals combine with Or. Without the Flags attribute a combined
''' value prints as a number.
''' </summary>
<Guid("6EF4980A-DB1A-4FAB-AE70-E409C2830C73")>
Public Enum enuSignals
    enuSignalsNone = 0
    enuSignalsLong = &H1
    enuSignalsShort = &H2
    enuSignalsExit = &H4
    enuSignalsReinforcingLong = &H200
    enuSignalsReinforcingShort = &H400
    enuSignalsTradingLong = &H4000
    enuSignalsTradingShort = &H8000

    ''' <summary>
    ''' These are declared out of value order: PendingExit is &amp;H800, below PendingLong
    ''' &amp;H1000 and PendingShort &amp;H2000.
    ''' </summary>
    enuSignalsPendingLong = &H1000
    enuSignalsPendingShort = &H2000
    enuSignalsPendingExit = &H800

    ' Special Signals for Value Based Charts
    enuSignalsPartialBuy = &H10000000
    ''' <summary>
    ''' The partial signals use bits 28 and 29, far above the other signals, which sit at bit 15 and
    ''' below.
    ''' </summary>
    enuSignalsPartialSell = &H20000000
End Enum


''' <summary>
''' enuAuto is &amp;H3, which is enuLong Or enuShort, so And with either direction bit is true for
''' auto.
''' </summary>
<Guid("729D8969-35FE-4edf-9455-9BA9A2828EC6")>
Public Enum enuTargetMode
    enuNone = 0
    enuLong = &H1
    enuShort = &H2
    enuAuto = &H3
End Enum

<Guid("8BC462C6-C125-491d-B69C-EB9FF68047A8")>
Public Enum enuTargetMethod
    enuTargetFibonacci = 0
    enuTargetTirone = 1
    enuTargeFibExtensions = 2
    enuTargetCustom = 3
End Enum

<Guid("D1E68614-82BA-47CE-BC47-F352F181A357")>
Public Enum enuService
    ''' <summary>
    ''' enuServiceAll sets all 16 low bits. That covers the three services and any later bit up to
    ''' &amp;H8000.
    ''' </summary>
    enuServiceQuotes = &H1
    enuServiceIntraday = &H2
    enuServiceHistorical = &H4
    enuServiceAll = &HFFFF
End Enum

''' <summary>
''' Represents a the table from which patterns should be collected
''' </summary>
''' <remarks></remarks>
<Guid("12B8F27D-452F-4EE8-BFE4-3FFE194449F8")> _
Public Enum enuReportTypes
    ''' <summary>
    ''' Shows the Strategy performance details. The is the main compiled strategy table (PerfArch)
    ''' </summary>
    ''' <remarks></remarks>
    enuStrategyPerformanceDetail
    ''' <summary>
    ''' Shows the Symbol performance details. This is the main compiled symbol table (SymbolArch)
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolPerformanceDetail
    ''' <summary>
    ''' Shows the strategy performance summury. This summarizes the ratios calculated out of PerfArch and SimArchFX
    ''' </summary>
    ''' <remarks></remarks>
    enuStrategyPerformanceSummary
    ''' <summary>
    ''' Shows the symbol performance summury
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolPerformanceSummary
    ''' <summary>
    ''' Displays the portfolio perf data along with BT and FT results. This comes from PerfArchSimYYDistinct
    ''' </summary>
    ''' <remarks></remarks>
    enuStrategyPortfolioSimulation
    ''' <summary>
    ''' Displays the portfolio perf data for symbols. This comes from PerfArchSim
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolPortfolioSimulation
    ''' <summary>
    ''' A table with all the VoteLineStats ID and their strategy IDs
    ''' </summary>
    ''' <remarks></remarks>
    enuVoteLineSummary
    ''' <summary>
    ''' A table display the votelines and how many pattern+drection they use
    ''' </summary>
    ''' <remarks></remarks>
    enuVoteLineReport
    ''' <summary>
    ''' A table with the FenlaRioPerformances Symbol Portfolio Distinct
    ''' </summary>
    ''' <remarks></remarks>
    enuSystemsSummary
    ''' <summary>
    ''' a tbale with the fenlarioperformances symbol portfolio
    ''' </summary>
    ''' <remarks></remarks>
    enuSystemsPerformance
    ''' <summary>
    ''' Report containing information of the rule/vote lines present in the best strategies selected after GA optimization
    ''' </summary>
    ''' <remarks></remarks>
    enuGARuleSummary
    ''' <summary>
    ''' Futures Account Summary
    ''' </summary>
    enuPortfolioAccountSummary
    ''' <summary>
    ''' Futures pending orders
    ''' </summary>
    enuPortfolioOrdersPending
    ''' <summary>
    ''' Futures Positions
    ''' </summary>
    enuPortfolioOpenPositions
    ''' <summary>
    ''' Futures Positions
    ''' </summary>
    enuPortfolioClosedPositions
    ''' <summary>
    ''' Futures Transaction History
    ''' </summary>
    enuPortfolioTransactionHistory
    ''' <summary>
    ''' Future schedule D report.
    ''' </summary>
    enuPortfolioScheduleD
    ''' <summary>
    ''' Future Equity report
    ''' </summary>
    ''' <remarks></remarks>
    enuPortfolioEquity

    ''' <summary>
    ''' Future Trade Report
    ''' </summary>
    ''' <remarks></remarks>
    enuTradeReport
    ''' <summary>
    ''' Future Trade Stats Report
    ''' </summary>
    ''' <remarks></remarks>
    enuTradesStatsReport
    ''' <summary>
    ''' Cross-Confirmation Report displaying information about all common Votelines used by two or more strategies selected for optimization
    ''' </summary>
    ''' <remarks></remarks>
    enuConsensusReport
    

    ''' <summary>
    ''' Displays the list of patterns
    ''' </summary>
    ''' <remarks></remarks>
    enuPatternReport
End Enum


''' <summary>
''' Describes the statistics a history column can adopt
''' </summary>
<Guid("1E8A3E0C-5E3B-405D-A1CF-6802AE11B312")>
Public Enum enuRTStatistic
    ''' <summary>
    ''' Values start at 1, so 0 is not a statistic.
    ''' </summary>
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

<Guid("6BB68D7E-BF5C-479F-8F51-43111E20DE5B")>
Public Enum enuPCDChartZone
    ''' <summary>
    ''' Both special zones are negative, enuChartZoneNone -1 and enuChartZoneSystemPlot -2, so they
    ''' cannot clash with plot areas.
    ''' </summary>
    enuChartZoneNone = -1
    enuChartZoneSystemPlot = -2
    ''' <summary>
    ''' Implicit values follow: PriceScale 2, VolumePlot 3, VolumeScale 4 and Stops 5.
    ''' </summary>
    enuChartZonePricePlot = 1
    enuChartZonePriceScale
    enuChartZoneVolumePlot
    enuChartZoneVolumeScale
    enuChartZoneStops


    ''' <summary>
    ''' enuNumPlotAreas also sets the base for the members after it. enuChartZonePlotN is 16 + N and
    ''' enuChartZonePlotScaleN is 32 + N, so Plot1 is 17 and PlotScale16 is 48. Changing 16
    ''' renumbers all of them.
    ''' </summary>
    enuNumPlotAreas = 16

    ' 1st plot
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

    ' 1st plot scale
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
    ''' These follow enuChartZonePlotScale16 (48), running from enuChartZoneFibST 49 through
    ''' enuChartZoneChevron 52.
    ''' </summary>
    enuChartZoneFibST
    enuChartZoneFibMT
    enuChartZoneFibLT
    enuChartZoneChevron
End Enum

<Guid("12AC25C4-163E-4ECD-A2CE-F369378B61AD")>
Public Enum enuSystemPalette
    enuSystemPaletteGreen
    enuSystemPaletteBrightPurple
    enuSystemPaletteDarkRed
    enuSystemPaletteDarkGrey
    enuSystemPaletteBrightRed
    enuSystemPaletteWhite
    enuSystemPaletteBlue
End Enum

<Guid("0E58D08F-57DD-4C06-B84F-F0361696C4FB")>
Public Enum enuPriceScalePosition
    enuPriceScaleRight = 0
    enuPriceScaleLeft = 1
End Enum

<Guid("BB6B2415-56D7-4A9A-B468-38A12EB8C355")>
Public Enum enuSystemPlotType
    ''' <summary>
    ''' enuSystemPlotTypeBoth is 2, not Full Or Annotation (0 Or 1 is 1). A default value of 0 means
    ''' Full.
    ''' </summary>
    enuSystemPlotTypeNone = -1
    enuSystemPlotTypeFull
    enuSystemPlotTypeAnnotation
    enuSystemPlotTypeBoth
End Enum

<Guid("81044134-0FC3-42A3-903F-5F8AC603BC45")>
Public Enum enuNotificationType
    enuInformation
    enuWarning
    enuError
    enuTimeout
    enuUpdate
End Enum

<Guid("F2E30000-8B9D-4EF9-BFF4-71AD9B6A0B6D")>
Public Enum enuNotificationGroup
    ''' <summary>
    ''' Implicit values run from 0 in declaration order, so inserting a group renumbers every group
    ''' after it.
    ''' </summary>
    enuGrpRuntimeError
    enuGrpSystemUsage
    enuGrpSystemStartup
    enuGrpShutdown
    enuGrpPersistancy
    enuGrpRealTimeFeed
    enuGrpDataDownload
    enuGrpWatchdog
    enuGrpDatabase
    enuGrpStrategy
    enuGrpPortfolio
    enuGrpScanner
    enuGrpScript
    enuGrpVotelines
    enuGrpSystemIntegrity
    enuGrpEvents
    enuGrpTrading
End Enum

<Guid("8A3A77EB-BE7B-48e2-A79C-050181EA00FA")>
Public Enum enuNotificationGroupDisplayID
    enuGroupIDFutureSymbolMapping ' Futures Symbol Group Mapping
End Enum

<Guid("6D6E041E-69D8-4D26-BEB1-7C02D992EA7D")>
Public Enum enuEntityWeight
    ''' <summary>
    ''' Values start at 1, so 0 is neither weight.
    ''' </summary>
    enuFull = 1
    enuOnlyName = 2
End Enum

''' <summary>
''' Values are 0, 5, 7 and 10, with gaps, so stepping by one lands on undefined values.
''' </summary>
<Guid("20015E76-CE69-45ab-B5AD-232DCD924355")>
Public Enum enuNewsStrategy
    ' Ignore News
    enuIgnoreNews = 0

    ' Avoid trades after new/spending FreezeTime (Stops will break the negative FreezeTime)
    enuPreciatePreviousEvent = 5

    ' Avoid trades uprior to upcoming events
    enuGoForUpcomingEvents = 7

    ' Trading as News is important ''' This enum is not functional
    enuTradeAsNewsIsImportant = 10
End Enum

<Guid("7FD48E30-F3E5-4F3A-839C-90EFE1E6F979")>
Public Enum enuScanList
    enuScanListAll
    enuScanListCurrent
    enuScanListMySymbols
    enuScanListSpecific
    enuScanListFocusList
End Enum

<Guid("2111C5D2-B022-436D-B06B-EC1ED29E43D8")>
Public Enum enuPriority
    ''' <summary>
    ''' Implicit values run from enuPriorityHigh 0 to enuPrioritySystem 3, so sorting by value puts
    ''' System after Low.
    ''' </summary>
    enuPriorityHigh
    enuPriorityNormal
    enuPriorityLow
    enuPrioritySystem
End Enum

<Guid("B2EFA4F6-FC7C-4F34-8CCC-9D7E02837886")>
Public Enum enuPlotScale
    enuPlotScaleCustom = 0
    enuPlotScalePrice = 1
    enuPlotScaleVolume = 2
End Enum

<Guid("2C1917E9-A40D-48CF-B4B1-66119A8A41EE")>
Public Enum enuPriceUnit
    enuPriceUnitNone
    enuPriceUnitATR
    enuPriceUnitPercent
    enuPriceUnitPoints
    enuPriceUnitPip
End Enum

<Guid("F3F4B281-1C33-4DA6-83CA-30AAAB3BF5CC")>
Public Enum enuPatternPower
    ''' <summary>
    ''' After -1, each power member's value equals its level: enuPatternPowerOff 0, enuPatternPower1
    ''' 1, enuPatternPower5 5.
    ''' </summary>
    enuPatternPowerToolbarDefined = -1
    enuPatternPowerOff
    enuPatternPower1
    enuPatternPower2
    enuPatternPower3
    enuPatternPower4
    enuPatternPower5
End Enum

<Guid("0A75D84D-4DCB-4E64-92B2-78AD37D73E5C")>
Public Enum enuProcessRequire
    '' Bitmask of conditions required to process the sub item
    None = &H0
    ''' <summary>
    ''' These are single-bit conditions, combined with Or.
    ''' </summary>
    NotInDataEvent = &H1
    NotInAnalysisEvent = &H2
    SameProfile = &H4
    SameMode = &H8
    ''' <summary>
    ''' ALL is &amp;HF and covers only the first four conditions. AllowDuringExiting and the flags
    ''' after it lie outside it.
    ''' </summary>
    ALL = &HF
    AllowDuringExiting = &H10
    AllowOnlyOnce = &H20
    EmptyCallstack = &H40
    NoUserInteraction = &H80
    AlwaysRunThroughTheQueue = &H100
End Enum

<Guid("4836407E-9EA3-400C-B3EA-537B42C58ED8")>
Public Enum enuReleaseType
    ALPHARELEASE
    BETARELEASE
    AUTOBUILD
    PRERELEASE
    OFFICIALRELEASE
End Enum

' Replaced by Textlines/Shapes as the entity type is now included on each line
' For now, the systems are not implemented as entity (TextSystems), however, one of these days, they would
<Guid("DEDE7CC6-FD70-4AAC-9F48-DB0938CC3926")>
<Obsolete()>
Public Enum enuEntityType
    enuTextline
End Enum

Public Enum enuPairRatioDateType
    BacketestEnd = 0
    FloatDate = 1
    Current = 2
    Dynamic = 3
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

Public Enum enuSymPairRatioMethod
    PriceRatio = 0
    BetaRatio = 1
    Division = 2
    ATRRatio = 3
    SDRRatio = 4
End Enum
