''' <summary>
''' Defines the color palettes to which colors can be assigned.
''' </summary>
<System.Runtime.InteropServices.Guid("8D202395-0438-468C-B486-C9EA0116F07E")> Public Enum enuPCDPalette
    ''' <summary>
    ''' Values follow declaration order, from 0 to enuPalSysBlue at 30. Inserting a member shifts
    ''' every later value.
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
''' Determined which date to use when calculating a pair ratio.
''' </summary>
''' <remarks>
''' For testing, could be either BacktestEnd or FloatDate. For live scanning, doing intraday, 
''' should be using FloatDate or Current.
''' </remarks>
Public Enum enuPairRatioDateType
    ''' <summary>
    ''' The chart end date if we are in testing, the symbol end date for live scanning.
    ''' </summary>
    BacketestEnd
    ''' <summary>
    ''' The date of the current bar, which can be in the past if float is used.
    ''' </summary>
    FloatDate
    ''' <summary>
    ''' The current date.
    ''' </summary>
    Current
    ''' <summary>
    ''' Dynamic is 3.
    ''' </summary>
    Dynamic
End Enum

''' <summary>
''' These are the supported parmeter types.
''' </summary>
<System.Runtime.InteropServices.Guid("46FA0DF6-09D4-4F91-BAD1-42DC0654EF0C")> Public Enum enuParamType
    enuParamTypeFloat
    enuParamTypeInteger
    enuParamTypeBoolean
    enuParamTypeString
    enuParamTypeEnum
    enuParamTypePeriod
    enuParamTypePlot
End Enum

''' <summary>
''' Determines the price bar for which the anchor points will be considered.
''' </summary>
<System.Runtime.InteropServices.Guid("F5ACF4E0-8D6A-460B-BC3A-EBF80A00068B")> Public Enum enuPatternDirection
    ''' <summary>
    ''' Most current long patterns
    ''' </summary>
    enuLongCurrent = -1
    ''' <summary>
    ''' Most recent long patterns
    ''' </summary>
    enuLongRecent = -2
    ''' <summary>
    ''' Distant long patterns
    ''' </summary>
    enuLongDistant = -3
    ''' <summary>
    ''' Most current short patterns
    ''' </summary>
    enuShortCurrent = -4
    ''' <summary>
    ''' Most recent short patterns
    ''' </summary>
    enuShortRecent = -5
    ''' <summary>
    ''' Distant short patterns
    ''' </summary>
    enuShortDistant = -6
    ''' <summary>
    ''' Every value is negative. None is -7 and Both is -8, so 0 is not a member.
    ''' </summary>
    enuNone = -7
    enuBoth = -8
End Enum
''' <summary>
''' The Guid attribute fixes this enum's identity for COM interop. Changing it changes the type that
''' COM clients see.
''' </summary>
<System.Runtime.InteropServices.Guid("B7D7788B-2A1F-4371-8595-38756572D8DB")> Public Enum enuPatternPower
    ''' <summary>
    ''' Off is 0, so enuPatternPowerN equals N for 1 to 5. ToolbarDefined at -1 lies outside that
    ''' range.
    ''' </summary>
    enuPatternPowerToolbarDefined = -1
    enuPatternPowerOff
    enuPatternPower1
    enuPatternPower2
    enuPatternPower3
    enuPatternPower4
    enuPatternPower5
End Enum
''' <summary>
''' Defines the periodicity of a data stream
''' </summary>
<System.Runtime.InteropServices.Guid("4BE1BC39-DB3A-465E-8361-662E22053794")> Public Enum enuPeriodicity
    ''' <summary>
    ''' Bar types not driven by time use negative values. Time-based periods run from Ticks 0 to
    ''' Yearly 6 in increasing length, so a comparison such as &gt;= enuPeriodDaily selects daily
    ''' and longer. enuPeriodAll 255 and enuPeriodInvalid -100 lie outside both ranges.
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
    enuPeriodAll = 255
End Enum
''' <summary>
''' The properties of a pitchfork.
''' </summary>
<System.Runtime.InteropServices.Guid("CC7DEB87-39EB-4246-8B1C-2EBE25DD1E87")> Public Enum enuPitchforkProp
    ''' <summary>
    ''' Values run 0 to 9 in declaration order. The names overlap with enuTrendlineProp members that
    ''' start at 100.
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
''' <summary>
''' Defines the types of pivot points.
''' </summary>
<System.Runtime.InteropServices.Guid("12518A95-F664-45AA-9240-807AAE670BA1")> Public Enum enuPivotPointType
    enuPeak
    enuValley
    enuAny
End Enum
<System.Runtime.InteropServices.Guid("9BA03625-2179-42EA-BC76-AA3DFF55981A")> Public Enum enuPlaceOrderResult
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
''' Defines the scale attached to a plot.
''' </summary>
<System.Runtime.InteropServices.Guid("7CF611C5-B5AD-44C1-B498-AC1C36899A6E")> Public Enum enuPlotScale
    enuPlotScaleCustom
    enuPlotScalePrice
    enuPlotScaleVolume
End Enum
''' <summary>
''' Used to associate plots with classification types that can be turned on/off individually 
''' through property pages.
''' </summary>
<System.Runtime.InteropServices.Guid("8FCA75CC-B69F-49B2-A927-54162FD13E0C")> Public Enum enuPlotType
    enuPlotTypeNone
    enuPlotTypeSystem
    enuPlotTypeIndicator
    enuPlotTypeFilter
    enuPlotTypeStops
    enuPlotTypePatterns
    enuPlotTypeTradePlans
    enuPlotTypeMeasurement
    ''' <summary>
    ''' enuNumPlotTypes is 8, the count of the members above it. New plot types go before it to keep
    ''' the count right.
    ''' </summary>
    enuNumPlotTypes
End Enum

<System.Runtime.InteropServices.Guid("18F84DC5-70F0-4C87-82F5-F145A9E240B4")> Public Enum enuPortSimCompareField
    enuNone
    ''' <summary>
    ''' enuStart and enuEnd alias the first and last fields, 0 and 16, and bound the range of
    ''' fields. A field added after enuStrategy must also move enuEnd.
    ''' </summary>
    enuStart = enuNone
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
    enuEnd = enuStrategy
End Enum
''' <summary>
''' Defines the type of value used as the position size.
''' </summary>
<System.Runtime.InteropServices.Guid("4FF7C364-EF22-4712-886A-65BAB9E0A8C4")> Public Enum enuPositionUnit
    enuDollars
    enuShares
End Enum
''' <summary>
''' The types of price bar ticks for which we can build systems.
''' </summary>
<System.Runtime.InteropServices.Guid("3D4CB223-C6C1-4DC3-A010-D7B7A3CCC444")> Public Enum enuPrice
    ''' <summary>
    ''' enuOpen starts at 1, so enuAdjustedClose is 7. An uninitialized variable holds 0, which is
    ''' neither a price nor enuInvalid.
    ''' </summary>
    enuInvalid = -1
    enuOpen = 1
    enuHigh
    enuLow
    enuClose
    enuVolume
    enuOpenInterest
    enuAdjustedClose
End Enum
<System.Runtime.InteropServices.Guid("36852A30-31A3-431F-BA77-24DCBE4972C3")> Public Enum enuPriceScalePosition
    enuPriceScaleRight
    enuPriceScaleLeft
End Enum
<System.Runtime.InteropServices.Guid("FE4F34A4-390E-4F5D-B35B-152892CD74B8")> Public Enum enuPriceUnit
    enuPriceUnitNone
    enuPriceUnitATR
    enuPriceUnitPercent
    enuPriceUnitPoints
    enuPriceUnitPip
End Enum
''' <summary>
''' Defines the sort ranking of events in a PCItem collection key.
''' </summary>
<System.Runtime.InteropServices.Guid("C379EA2F-1C59-49C4-BA52-58F7C396644D")> Public Enum enuPriority
    ''' <summary>
    ''' These explicit values set the sort rank in the collection key. Renumbering changes the order
    ''' of events.
    ''' </summary>
    enuPriorityHigh = 0
    enuPriorityNormal = 1
    enuPriorityLow = 2
    enuPrioritySystem = 3
End Enum

''' <summary>
''' Defines the conditions under which a process request may run.
''' </summary>
<System.Runtime.InteropServices.Guid("003F972E-64CA-41E7-9403-A4384D189ACC")> Public Enum enuProcessRequire
    ''' <summary>
    ''' Flags combined with Or. ALL is 15 = 1 Or 2 Or 4 Or 8 and covers only the first four
    ''' conditions. AllowDuringExiting and the later flags are never part of ALL and must be added
    ''' separately. The next free flag is 512.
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
''' The valid profile types that OT supports.
''' </summary>
''' <remarks>
'''*******************************************************************************************
'''   
''' WARNING 
'''   
''' Do not move, delete, change the value, rename or otherwise alter the enumerated values
''' in any releases on the same release sequence going forward. A series of tables used during 
''' database upgrades use the enum values as a convention in a max() statement. If the values
''' do not increase on subsequent releases, the upgrade can corrupt the data.
'''   
'''*******************************************************************************************
''' </remarks>
<System.Runtime.InteropServices.Guid("DCF05140-65F2-438F-9EDE-8E8A6B0C0CDF")> Public Enum enuProfileMode
    ''' <summary>
    ''' enuInvalid at -1 makes enuEOD 0, enuRT 1 and enuTest 2. Under the warning above, a new mode
    ''' goes at the end with a larger value.
    ''' </summary>
    enuInvalid = -1
    enuEOD
    enuRT
    enuTest
End Enum

<System.Runtime.InteropServices.Guid("F1A7952A-6567-4F53-AB36-A169236971C1")> Public Enum enuProfileType
    ''' <summary>
    ''' enuInvalid at -1 makes enuStocks 0, so an uninitialized variable reads as enuStocks.
    ''' </summary>
    enuInvalid = -1
    enuStocks
    enuFutures
    enuFunds
End Enum
''' <summary>
''' Enum values available for setting the OT realtime startup method.
''' </summary>
<System.Runtime.InteropServices.Guid("59B5B1F9-1ED7-402D-94D7-BBAD95563983")> Public Enum enuRTStartup
    enuAlways
    enuRTProfile
    enuManual
End Enum
<System.Runtime.InteropServices.Guid("6E637813-D1F7-4130-9AC5-5B4703C78BDD")> Public Enum enuRTStatistic
    ''' <summary>
    ''' Starts at 1, so enuRTBidTime is 22 and 0 is no statistic.
    ''' </summary>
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
<System.Runtime.InteropServices.Guid("593834AB-1E96-47BD-9387-95144E0C1548")> Public Enum enuRTStatusCode
    ''' <summary>
    ''' Failure at -1 shifts the rest. NotInitialized is 0, which is also the value of an
    ''' uninitialized variable. Success is 1 and Reconnecting is 14.
    ''' </summary>
    enuRTFailure = -1
    enuRTNotInitialized
    enuRTSuccess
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
''' Defines how the charts should be recalculated/repainted.
''' </summary>
<System.Runtime.InteropServices.Guid("7F526E3A-BBE3-4684-AA64-0CA892C59440")> Public Enum enuRecalcChart
    ''' <summary>
    ''' Starts at 1, so Refresh is 2 and All is 3.
    ''' </summary>
    enuRecalcChartSystemPlot = 1
    enuRecalcChartRefresh
    enuRecalcChartAll
End Enum
<System.Runtime.InteropServices.Guid("CBE5CE5F-B4A6-4B44-98BB-59561EEF23A8")> Public Enum enuReleaseType
    ALPHARELEASE
    BETARELEASE
    AUTOBUILD
    PRERELEASE
    OFFICIALRELEASE
End Enum

''' <summary>
''' Defines the kinds of reports avaliable in OT.
''' </summary>
<System.Runtime.InteropServices.Guid("4F1A0FBD-0A26-48CC-B91F-B73B2383223E")> Public Enum enuReportTypes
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
    enuPatternReport
End Enum

''' <summary>
''' Defines which symbols should be run in a specific scan.
''' </summary>
<System.Runtime.InteropServices.Guid("9B136BFE-039D-47C8-AA28-3A9806E34B79")> Public Enum enuScanList
    enuScanListAll          'run the scan on the entire database
    enuScanListCurrent      'run the scan on the symbol currently in the system
    enuScanListMySymbols    'run the scan on the user's MySymbols list
    enuScanListSpecific     'run the scan on the string passed to the scan method
    enuScanListFocusList    'run the scan on the user's focus list
End Enum

''' <summary>
''' Defines how to seasonality calculates the percent range of the first bar of the bigger
''' parent period.
''' </summary>
<System.Runtime.InteropServices.Guid("36CA9283-353A-4BB3-8097-BD15225E6592")> Public Enum enuSeasonalityFloatingPeriod
    enuYearly
    enuQuarterly
    enuMonthly
    enuWeekly
    enuDaily
End Enum

''' <summary>
''' Defines the periodicity of seasonality calculations.
''' </summary>
<System.Runtime.InteropServices.Guid("73734F69-61D4-4F19-9390-F85053B0D56A")> Public Enum enuSeasonalityPeriodicity
    enuSeasonalityQuarterly
    enuSeasonalityMonthly
    enuSeasonalityWeekOfYear
    enuSeasonalityWeekOfQuarter
    enuSeasonalityDayOfMonth
    enuSeasonalityDayOfWeek
    enuSeasonalityHourOfWeek
    enuSeasonalityHourOfDay
End Enum

<System.Runtime.InteropServices.Guid("8C21C262-0A73-4E8F-A55B-F0014F9E4504")> Public Enum enuSectorPlacement
    enuAuto
    enuMaxRows
    enuMaxCols
End Enum

''' <summary>
''' Defines the services that should be provided for a specific symbol.
''' </summary>
<System.Runtime.InteropServices.Guid("8D4E6B51-08B3-4A67-95EE-323C4F0528DF")> Public Enum enuService
    ''' <summary>
    ''' Flags combined with Or. enuServiceAll is &amp;HFFFF = 65535, every bit of the low 16, so it
    ''' also includes any flag later added up to &amp;H8000.
    ''' </summary>
    enuServiceQuotes = 1    'download the latest quotes
    enuServiceIntraday = 2    'download the latest intraday prices
    enuServiceHistorical = 4    'download all historical data
    enuServiceAll = &HFFFF   'download all available services for this type of security
End Enum

<System.Runtime.InteropServices.Guid("C859C115-BD04-4008-92AD-66DA9FA3E302")> Public Enum enuSignalAlertDirections
    ''' <summary>
    ''' Both is 0, not Long Or Short (3). SigLong and SigShort take their values, 1 and 2, from
    ''' enuSignals, so changing those flags changes these too.
    ''' </summary>
    Both = 0
    SigLong = enuSignals.enuSignalsLong
    SigShort = enuSignals.enuSignalsShort
End Enum
<System.Runtime.InteropServices.Guid("D7A906A4-C670-466C-AF04-62E7EC08D82B")> Public Enum enuSignals
    ''' <summary>
    ''' Every member except None is a single bit, so members combine with Or and are tested with
    ''' And. They are not listed in bit order: the pending flags &amp;H800, &amp;H1000 and
    ''' &amp;H2000 fall between the reinforcing and trading flags, so check all members for a free
    ''' bit before adding one.
    ''' </summary>
    enuSignalsNone = 0
    enuSignalsLong = &H1
    enuSignalsShort = &H2
    enuSignalsExit = &H4
    enuSignalsReinforcingLong = &H200
    enuSignalsReinforcingShort = &H400
    enuSignalsTradingLong = &H4000
    enuSignalsTradingShort = &H8000
    enuSignalsPendingLong = &H1000
    enuSignalsPendingShort = &H2000
    enuSignalsPendingExit = &H800
    enuSignalsPartialBuy = &H10000000
    enuSignalsPartialSell = &H20000000
End Enum

''' <summary>
''' A trinary value indicating whether we are optimizing, running a forward test, or both.
''' </summary>
<System.Runtime.InteropServices.Guid("380F8767-2593-4284-A0C3-91A883292ED8")> Public Enum enuSimulationPeriod
    enuBackTest
    enuForwardTest
    enuBoth
    ''' <summary>
    ''' enuDateRange is 3, after the three test choices.
    ''' </summary>
    enuDateRange
End Enum

<System.Runtime.InteropServices.Guid("67B282D5-B6AA-4A4E-A12A-BF377FB1D90E")> Public Enum enuSortType
    enuDataSingle
    enuDataInteger
    enuDataString
End Enum


''' <summary>
''' Unlike most enums here, this one carries no Guid attribute. Values run from None 0 to DivisionBA
''' 6.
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

<System.Runtime.InteropServices.Guid("FD8F99AB-5BFA-41AA-9AA5-10C293975901")> Public Enum enuStops
    ''' <summary>
    ''' Each stop code is shifted left by four bits, so every member has its low four bits zero: 1
    ''' &lt;&lt; 4 = 16, 15 &lt;&lt; 4 = 240, &amp;H10 &lt;&lt; 4 = 256, 31 &lt;&lt; 4 = 496. Hex
    ''' &amp;H10 continues right after decimal 15. Codes 10 to 13, 29 and 30 are not assigned. No
    ''' member is 0, so an uninitialized variable of this type holds no stop.
    ''' </summary>
    enuStopReversing = 1 << 4
    enuStopSystemDefined = 2 << 4
    enuStopFixedLoss = 3 << 4
    enuStopLossPivot = 4 << 4
    enuStopInactivity = 5 << 4
    enuStopFixedProfit = 6 << 4
    enuStopProfitPivot = 7 << 4
    enuStopProfitTrail = 8 << 4
    enuStopBreakEven = 9 << 4
    enuStopTrailPivot = 14 << 4
    enuStopNextPivot = 15 << 4
    enuStopMovAvgXOver = &H10 << 4
    enuStop2MovAvgXOver = &H11 << 4
    enuStopOptionStrike = &H12 << 4
    enuStopEights = &H13 << 4
    enuStopUserDefined = &H14 << 4
    enuStopNBar = &H15 << 4
    enuStopTimeBoundary = &H16 << 4
    enuStopOptionExpiration = &H17 << 4
    enuStopPositionFixedLoss = &H18 << 4
    enuStopPositionFixedProfit = &H19 << 4
    enuStopPositionTrailing = &H1A << 4
    enuStopTRADEPLAN = &H1B << 4
    enuStopGENERATED = &H1C << 4
    enuStopEndOfData = 31 << 4
End Enum
''' <summary>
''' Defines the type of exit strategy in a trade plan.
''' </summary>
<System.Runtime.InteropServices.Guid("16D795B1-BFBD-4913-BECD-04987C241D83")> Public Enum enuStrategyExitType
    enuAny
    enuMechanical
    enuNextPivotPoint
End Enum

<System.Runtime.InteropServices.Guid("BDD9C5E0-35E3-493E-BC43-6E69AA4D7BB2")> Public Enum enuStrategyOptimizationType
    enuAny
    enuNonOptimized
    enuOptimized
End Enum

''' <summary>
''' Determines the methodoogy used to convert a pair of prices into a ratio.
''' </summary>
''' <remarks>
''' Selecting a different value impacts how many pair combinations are considered within a
''' scan, and therefore the massive number of tables required to store the data. Don't mess
''' with this enum unless you are sure you know what you are doing.
''' </remarks>
Public Enum enuSymPairRatioMethod
    ''' <summary>
    ''' Values follow declaration order, from PriceRatio 0 to SDRRatio 4. Reordering changes the
    ''' number each method maps to.
    ''' </summary>
    PriceRatio  'default method
    BetaRatio   'permits comparison using the beta ratio between the A/B symbols
    Division
    ATRRatio
    SDRRatio
End Enum

''' <summary>
''' Defines the symbol classes to which enumerated symbolcommand values can be applied.
''' </summary>
<System.Runtime.InteropServices.Guid("FD3D2A54-0F21-42CA-ADC0-E6B3B1D9C907")>
Public Enum enuSymbolClass
    ''' <summary>
    ''' Flag values. enuInvalid 0 is the empty combination and the value of an uninitialized
    ''' variable.
    ''' </summary>
    enuInvalid = 0
    enuDefault = 1      'method works with normal issues
    enuGroup = 2        'works with composite symbols
    enuETF = 4          'works with ETF's and mutual funds
    enuOptionable = 8   'works with optionable equities
End Enum

''' <summary>
''' Defines the commands that direct syshost activities. 
''' </summary>
<System.Runtime.InteropServices.Guid("5B471402-FE37-4E24-B387-ACFE5CD3EA85")> Public Enum enuSymbolCommand
    ' General Data Handling Options
    enuSymbolOnlyProcessIfExistingAsChart = 1    'if it's a chart, you can process it, but don't fetch it or add it
    ''' <summary>
    ''' Each command is a distinct power of two from 1 to 32768, so commands combine with Or. The
    ''' next free flag is 65536.
    ''' </summary>
    enuInterpretSymbolAsCommand = 2        'symbol is not a ticker, but a command as to how to produce a system
    enuSymbolCopyDataFields = 4            'if it does exist, copy the data fields to the new object; otherwise do not update existing fields
    enuSymbolDownloadDataOnDemand = 8    'download data if and as needed
    enuSymbolDownloadDataForced = 16        'download data whether it is needed or not

    ' Analysis Options
    enuSymbolAnalyze = 32
    enuSymbolRunStrategies = 64            'run strategies and patterns for this symbol
    enuSymbolRunPatterns = 128            'run only patterns for this symbol
    enuSymbolAnalyzeForceBT = 256            'force back test completion
    enuSymbolAnalyzeAsNeeded = 512
    enuSymbolCacheData = 1024            'download to cache, but don't analyze, bt or store
    enuSymbolCalculateIndicatorColumns = 2048    'run the indicator column methods and store data in the specified columns
    enuSymbolCalculateEasyColumns = 4096

    enuSymbolUpdateOptionChain = 8192
    enuSymbolUpdateOptionModeledData = 16384
    enuSymbolCalculateSystemColumns = 32768    'run the system advise column formulas on the chart


End Enum

''' <summary>
''' Defines the source of symbols that are to be examined.
''' </summary>
<System.Runtime.InteropServices.Guid("A5590583-9145-4AED-B5CC-6A112609F031")> Public Enum enuSymbolSource
    enuPortfolio    'get symbol list from current sims
    enuSymbolList   'get symbol list from a row from the tbllists
    enuSymbol       'add a single symbol to the list
End Enum

''' <summary>
''' Used to order the symbols being processed within PCD.
''' </summary>
<System.Runtime.InteropServices.Guid("1E78D9EC-24EF-47F8-944D-862A9FA99763")> _
Public Enum enuSymbolTestPriority
    ''' <summary>
    ''' Declaration order gives the values 0 to 9. Moving a member changes where its symbols fall in
    ''' the ordering.
    ''' </summary>
    enuPriorityChart             'do charts over everything else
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

<System.Runtime.InteropServices.Guid("8CD33032-61C3-4749-ADFC-0FA636F916F7")> Public Enum enuSymbolType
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

<System.Runtime.InteropServices.Guid("3A85F844-5500-437D-BF89-128640D6908B")> Public Enum enuSystemClass
    enuSystemClassOscillator
    enuSystemClassMovingAverage
    enuSystemClassTrend
    enuSystemClassPattern
    enuSystemClassDivergence
End Enum
''' <summary>
''' Defines the palette for a specific system plot.
''' </summary>
<System.Runtime.InteropServices.Guid("41EE386F-1E67-44C0-9B68-A27303DC7841")> Public Enum enuSystemPalette
    enuSystemPaletteGreen
    enuSystemPaletteBrightPurple
    enuSystemPaletteDarkRed
    enuSystemPaletteDarkGrey
    enuSystemPaletteBrightRed
    enuSystemPaletteWhite
    enuSystemPaletteBlue
End Enum

''' <summary>
''' Defines which parts of the system plot are drawn. 
''' </summary>
<System.Runtime.InteropServices.Guid("4FA7650D-9F58-4230-9966-FA625BAA7AC2")> Public Enum enuSystemPlotType
    ''' <summary>
    ''' These are not flags: Both is 2, while Full Or Annotation would be 0 Or 1 = 1. None is -1, so
    ''' an uninitialized variable holds 0, which is Full.
    ''' </summary>
    enuSystemPlotTypeNone = -1
    enuSystemPlotTypeFull
    enuSystemPlotTypeAnnotation
    enuSystemPlotTypeBoth
End Enum
''' <summary>
''' Defines whether or not system signals must agree for trades to be entered.
''' </summary>
''' <remarks>
''' enuSystemSignalsMethodOff means that systems do not need to react together.
''' enuSystemSignalsMethodAny means that any single system can trigger a trade entry.
''' enuSystemSignalsMethodAll means that all of the systems must agree.
''' enuSystemSignalsMethodPERCENT means that all of the systems being considered must register
''' the same signal within the PercentRequired range.
''' 
''' </remarks>
<System.Runtime.InteropServices.Guid("3AA971B7-0377-40C5-A6AE-95E98F5CD582")>
Public Enum enuSystemSignalsMethod
    enuSystemSignalsMethodOFF
    enuSystemSignalsMethodANY
    enuSystemSignalsMethodALL
    enuSystemSignalsMethodPERCENT
End Enum
''' <summary>
''' Defines the method used to calculate targets in a strategy.
''' </summary>
<System.Runtime.InteropServices.Guid("2ADBD1D2-6AF4-4D6C-9FA8-B7FEBC67E0A3")> Public Enum enuTargetMethod
    enuTargetFibonacci
    enuTargetTirone
    enuTargeFibExtensions
    enuTargetCustom
End Enum
''' <summary>
''' Defines the target's mode, whether for long or short target.
''' </summary>
<System.Runtime.InteropServices.Guid("85C217F1-E93E-4F79-A377-9BB0546D90B5")> Public Enum enuTargetMode
    enuNone    'signals that a target is not set
    enuLong    'defines target as a long target
    enuShort    'defines target as a short target
    enuAuto    'allows volue to be set to either long or short, depending on how the pattern is defined for trading
End Enum

''' <summary>
''' Defines the term for a target.
''' </summary>
<System.Runtime.InteropServices.Guid("2AD4BDD2-118E-4695-9E1E-4B48CC2C23BF")> Public Enum enuTerm
    enuTermNone = -1
    enuTermShort = 0
    enuTermMedium = 1
    enuTermLong = 2
End Enum

<System.Runtime.InteropServices.Guid("B1C01834-CA67-4150-AC5C-B827483BC0A6")> Public Enum enuTestPeriod As Byte
    ''' <summary>
    ''' The underlying type is Byte, so every value must stay between 0 and 255 and no negative
    ''' sentinel is possible. enuNotSet 0 is the value of an uninitialized variable.
    ''' </summary>
    enuNotSet = 0
    enuBackTest
    enuForwardTest
    enuNone
End Enum
''' <summary>
''' Used by strategies to determine if the dates for a back test and/or forward test are 
''' determined by a trinary approach or a date range.
''' </summary>
<System.Runtime.InteropServices.Guid("26F490AD-DC98-4969-8764-8EFCEC76F15D")> Public Enum enuTestPeriodType
    enuTestPeriodTypeFloating
    enuTestPeriodTypeFixed
End Enum
<System.Runtime.InteropServices.Guid("E98BCDE5-0097-4F5B-A5EF-EAEC44AE31EE")> Public Enum enuTextAlign
    ''' <summary>
    ''' Several members share a value. Left, Top and NoUpdateCP are all 0, so an And test can never
    ''' detect them. Center (6) contains the Right bit (2), and BaseLine (24) contains the Bottom
    ''' bit (8), so testing for Right or Bottom with And also matches Center or BaseLine.
    ''' </summary>
    enuTextAlignLeft = 0
    enuTextAlignRight = 2
    enuTextAlignCenter = 6
    enuTextAlignTop = 0
    enuTextAlignBottom = 8
    enuTextAlignBaseLine = 24
    enuTextAlignNoUpdateCP = 0
    enuTextAlignUpdateCP = 1
End Enum

<System.Runtime.InteropServices.Guid("B8618013-3B3D-4AB6-AA2E-730068518E77")> Public Enum enuTextFormat
    ''' <summary>
    ''' These members refer to members declared below them, which the compiler allows for constant
    ''' expressions. Because the parts share no bits, + gives the same result as Or: LeftTop = 0 + 0
    ''' = 0, LeftBottom = 0 + 8 = 8, RightBottom = 2 + 8 = 10. A new combined member whose parts
    ''' overlap would not equal their Or.
    ''' </summary>
    enuTextFormatLeftTop = enuTextFormat.enuTextFormatLeft + enuTextFormat.enuTextFormatTop
    enuTextFormatLeftBottom = enuTextFormat.enuTextFormatLeft + enuTextFormat.enuTextFormatBottom
    ''' <summary>
    ''' The &amp; suffix makes these Long literals. Each still fits in the Integer range of the
    ''' enum, e.g. &amp;H8000&amp; is 32768.
    ''' </summary>
    enuTextFormatLeft = &H0&
    enuTextFormatTop = &H0&
    enuTextFormatRightTop = enuTextFormat.enuTextFormatRight + enuTextFormat.enuTextFormatTop
    enuTextFormatRightBottom = enuTextFormat.enuTextFormatRight + enuTextFormat.enuTextFormatBottom
    enuTextFormatRight = &H2&
    enuTextFormatBottom = &H8&
    enuTextFormatHCenter = &H1&
    enuTextFormatVCenter = &H4&
    ''' <summary>
    ''' Center = 1 + 4 = 5, both centering flags together.
    ''' </summary>
    enuTextFormatCenter = enuTextFormat.enuTextFormatHCenter + enuTextFormat.enuTextFormatVCenter
    enuTextFormatWordBreak = &H10&
    enuTextFormatSingleLine = &H20&
    enuTextFormatExpandTabs = &H40&
    enuTextFormatTabStop = &H80&
    enuTextFormatNoClip = &H100&
    enuTextFormatExternalLeading = &H200&
    enuTextFormatCalcRect = &H400&
    enuTextFormatNoPrefix = &H800&
    enuTextFormatPathEllipsis = &H4000&
    enuTextFormatEndEllipsis = &H8000&
    enuTextFormatWordEllipsis = &H40000
End Enum

<System.Runtime.InteropServices.Guid("411CA3AC-24BD-42AF-9916-4E507DE67B06")> Public Enum enuTimeframeMethod
    ''' <summary>
    ''' No member is 0, so an uninitialized variable holds neither method.
    ''' </summary>
    enuDynamic = 1
    enuPrevBar = 2
End Enum

<System.Runtime.InteropServices.Guid("E6AB36E8-710A-4CBE-B318-B1A2587E1C1B")> Public Enum enuTrackType
    enuTrackTypeVote
    enuTrackTypeSystem
    enuTrackTypeFilter
End Enum

<System.Runtime.InteropServices.Guid("43A42F12-D86D-476F-966F-D66CAC5F97F9")> Public Enum enuTradeSizeUnit
    enuTradeSizeUnitDollar
    enuTradeSizeUnitPercent
    enuTradeSizeUnitShares
End Enum

''' <summary>
''' Defines the trade directions available to an individual strategy.
''' </summary>
''' <remarks>Basically, either go long, short or both. </remarks>
<System.Runtime.InteropServices.Guid("404AAA7E-5008-4235-ACBB-50BB83347080")> Public Enum enuTradeTypes
    ''' <summary>
    ''' Both is 3 = Shorts Or Longs, so an And test against enuLongs holds for both Longs and Both.
    ''' No member is 0.
    ''' </summary>
    enuShorts = 1
    enuLongs = 2
    enuBoth = 3
End Enum


<System.Runtime.InteropServices.Guid("11D742E0-DA08-4DCB-92AD-C91638784FEF")> Public Enum enuTradingSession
    enuInvalid
    enuRTH
    enuPreMarket
    enuPostMarket
End Enum

<System.Runtime.InteropServices.Guid("94A48BF6-8B7C-4F44-A7CC-DDD3BDDB64C7")> Public Enum enuTrendlineProp As Short
    'Dictionary supported trendline properties
    enuLinePropStyle = 100
    ''' <summary>
    ''' Members continue from enuLinePropStyle = 100, so Width is 101 and enuInRange is 111, all
    ''' within Short. Several names match enuPitchforkProp, where enuLinePropDate1 is 3 rather than
    ''' 103, so values from the two enums are not interchangeable.
    ''' </summary>
    enuLinePropWidth
    enuLinePropColor
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropTag
    enuLinePropAlert
    enuLinePropAlertEnabled   'the alert can be turned off and on individually
    enuGraphPoints
    enuInRange
End Enum

<System.Runtime.InteropServices.Guid("C8B8A373-645A-46E1-B3F7-07D30E1CE5F6")> Public Enum enuUnitType
    ''' <summary>
    ''' enuUnitPrice is 1 and enuUnitReturn is 2, so 0 is no unit.
    ''' </summary>
    enuUnitPrice = 1
    enuUnitReturn
End Enum

''' <summary>
''' A list of values that can be passed to the Compiler subsystem to
''' control the compile process and the activities created by the successful completion
''' of a project compilation.
''' </summary>
<System.Runtime.InteropServices.Guid("389FA7BD-FAFF-4E72-87EF-FDEEE35A9959")> Public Enum enuVBACompileProject
    ''' <summary>
    ''' enuCompileInvalid is 0, the value of an uninitialized variable.
    ''' </summary>
    enuCompileInvalid 'used when a pass of the project via a method is not required
    enuCompileAll
    enuCompileAllUserDefined
    enuCompileAllUserDefinedGlobal
    enuCompileAllLists
    enuCompileAllStrategies
    enuCompileAllColorCharts
    enuCompileAllTradePlans
    enuCompileAllSetups
    enuCompileAllITS
    enuCompileGlobal
    enuCompileOuterloop
    enuCompileUserDefined
    enuCompileLists
    enuCompileStrategies
    enuCompileColorCharts
    enuCompileTradePlans
    enuCompileSetups
    enuCompileOptionTargets
    enuCompileTradeScopes
    enuCompileDynamicTrends
    enuCompileDSSSignalRanks
    enuCompileDSSMarketFilters
    enuCompileAlerts
    enuCompileQuickIndicators
    enuCompileITS
    enuCompileWizard
    enuCompileInternalIndicators
    enuCompileThrottle
End Enum

<System.Runtime.InteropServices.Guid("B3D773AC-28BF-4CB9-83DC-CB7C1558EB9C")> Public Enum enuVotingStrategy
    enuVotingStrategyClassicOT
    enuVotingStrategySystemsOnly
    enuVotingStrategyARM2R2
    enuVotingStrategyARM2R3
    enuVotingStrategyARM2R4
End Enum

<System.Runtime.InteropServices.Guid("065DD858-5071-42C5-BDE0-8635E77BED4D")> Public Enum enuZOrder
    enuZOrderBack
    enuZOrderMiddle
    enuZOrderFront
    enuZOrderFrontFront
End Enum


<System.Runtime.InteropServices.Guid("560DBBEA-2C4A-484C-B716-0A88A123AF88")> Public Enum enumNotifyPriority
    ''' <summary>
    ''' Values follow declaration order from 0 to 3, so enuHighest1 (3) is greater than enuHighest2
    ''' (2).
    ''' </summary>
    enuLowest
    enuMedium
    enuHighest2
    enuHighest1
End Enum

''' <summary>
''' Decides the degree to which the object needs to distruct/shutdown when opter is closing
''' </summary>
<System.Runtime.InteropServices.Guid("E7E63ACB-C00A-4726-B737-B57CFCDAD2E4")> Public Enum enumRunType
    ''' <summary>
    ''' Partial is 1 and Full is 2, so 0 is no run type.
    ''' </summary>
    enuPartialRun = 1
    enuFullRun
End Enum
''' <summary>
''' What originated the shutdown request.
''' </summary>
<System.Runtime.InteropServices.Guid("DCE05DC7-168D-4734-BC71-4B7C2CF2BC3B")>
Public Enum enumShutdownMethod
    ''' <summary>
    ''' Values run from 0 to 5, with enuWMCLOSE at 5.
    ''' </summary>
    enuFileExit = 0  'file|exit
    enuExitOT        'exit request by user
    enuUnload
    enuEnd           'app.end in VB
    enuExitProcess   'opter exit process is invoked
    enuWMCLOSE       'windows requesting a close
End Enum
