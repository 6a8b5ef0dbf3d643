' Declares named integer constants for chart zones, drawing modes, graph tools, palettes, signals,
' stops, symbols, real-time status, reports and test periods, and holds no logic. Most enums carry
' a fixed GuidAttribute from System.Runtime.InteropServices so the type keeps one identity when
' exposed through COM, while enuPairRatioDateType, enuSpreadOperation and enuSymPairRatioMethod
' have none. Some enums are plain sequences usable as indexes, some are bit flags combined with Or
' and tested with And, and some mix aliases or gaps. A member without an initializer takes the
' previous member's value plus one, so reordering such members renumbers them. The same member
' name can carry different values in different enums, so a value must be read through its own
' type.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Fixed zones are 1 to 5, and the two negative values mark no zone and the system plot, so a sign
''' test separates them from real areas.
''' </summary>
<Guid("AFA2FFBC-BC34-464E-B476-9C62A7D013F0")>
Public Enum enuPCDChartZone

    enuChartZoneNone = -1
    enuChartZoneSystemPlot = -2
    enuChartZonePricePlot = 1
    enuChartZonePriceScale = 2
    enuChartZoneVolumePlot = 3
    enuChartZoneVolumeScale = 4
    enuChartZoneStops = 5
    ''' <summary>
    ''' enuNumPlotAreas is a count, not a zone; the sixteen Plot and sixteen PlotScale members below
    ''' are numbered from it.
    ''' </summary>
    enuNumPlotAreas = 16


    ''' <summary>
    ''' Plot n is 16 + n, so Plot1 = 17 and Plot16 = 32.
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
    ''' PlotScale n is 32 + n, a fixed offset of 16 from its plot: Plot5 = 21 pairs with PlotScale5
    ''' = 37.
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
    ''' The hex zones begin at &amp;H31 = 49, directly after PlotScale16 = 48, so they never collide
    ''' with a per-plot zone.
    ''' </summary>
    enuChartZoneFibST = &H31
    enuChartZoneFibMT = &H32
    enuChartZoneFibLT = &H33
    enuChartZoneChevron = &H34

End Enum

''' <summary>
''' Sixteen consecutive codes from 1 to 16, running from all-black to all-white; 0 and anything
''' above 16 name no mode.
''' </summary>
<Guid("8239E1D2-2897-448E-BD86-B13ED82AFA10")>
Public Enum enuPCDDrawMode

    enuDrawBlack = 1                    'Blackness
    enuDrawNotMergePen = 2              'DPSoon
    enuDrawMaskNotPen = 3               'DPSona
    enuDrawNotCopyPen = 4               'PSon
    enuDrawMaskPenNot = 5               'SDPona
    enuDrawNot = 6                      'Dpon
    enuDrawXorPen = 7                   'DPSxon
    enuDrawNotMaskPen = 8               'DPSDxon
    enuDrawMaskPen = 9                  'DPSDaon
    enuDrawNotXorPen = 10               'DPSnaon
    enuDrawNop = 11                     'D
    enuDrawMergeNotPen = 12             'DPSno
    enuDrawCopyPen = 13                 'PS
    enuDrawMergePenNot = 14             'PSDno
    enuDrawMergePen = 15                'DPSao
    enuDrawWhite = 16                   'Whiteness

End Enum

''' <summary>
''' Tool codes run without gaps from 0 to 34, so a range check of 0 to 34 covers every member, and
''' appending after EightsAlert leaves existing numbers unchanged.
''' </summary>
<Guid("1F01B614-6D47-4404-BEC7-FEA2756D4763")>
Public Enum enuPCDGraphMode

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
''' Slots are consecutive from 0 to 30, 31 in all, so an array indexed by this enum needs 31
''' elements; the five system plot slots sit at 10 to 14.
''' </summary>
<Guid("5DCFBA14-5097-4DE0-8E8C-933FF9490A5C")>
Public Enum enuPCDPalette
    enuPalPrice = 0          ' Price
    enuPalVolume = 1         ' Volume
    enuPalScale = 2          ' Scale
    enuPalScaleText = 3
    enuPalBackground = 4     ' Background
    enuPalGridlines = 5      ' Gridlines
    enuPalAsstlines = 6      ' Ast lines
    enuPalAsstbuytag = 7     ' Asst Buy Tag
    enuPalAsstselltag = 8    ' Asst. Sell Tag
    enuPalOverlayplot = 9    ' Overlay plot
    enuPalSysplot1 = 10
    enuPalSysplot2 = 11
    enuPalSysplot3 = 12
    enuPalSysplot4 = 13
    enuPalSysplot5 = 14
    enuPalBorder = 15        ' chart border
    enuPalSigLong = 16
    enuPalSigShort = 17
    enuPalSigExit = 18
    enuPalSidTxt = 19        ' chart text
    enuPalSidTxtSel = 20        ' chart selected text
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

''' <summary>
''' Members take 0 to 3 in declaration order.
''' </summary>
Public Enum enuPairRatioDateType
    BacketestEnd
    FloatDate
    Current
    Dynamic
End Enum

<Guid("1EBCF844-367A-4AA0-A418-479B93393284")>
Public Enum enuParamType
    enuParamTypeFloat
    enuParamTypeInteger
    enuParamTypeBoolean
    enuParamTypeString
    enuParamTypeEnum
    enuParamTypePeriod
    enuParamTypePlot
End Enum

''' <summary>
''' Off is 0 and levels 1 to 5 follow implicitly; ToolbarDefined = -1 sits below Off, so a test such
''' as power &gt; Off excludes it as well.
''' </summary>
<Guid("C9BE50B3-D501-4CEF-BA6A-9089C536233E")>
Public Enum enuPatternPower

    enuPatternPowerToolbarDefined = -1
    enuPatternPowerOff = 0
    enuPatternPower1
    enuPatternPower2
    enuPatternPower3
    enuPatternPower4
    enuPatternPower5

End Enum

''' <summary>
''' Every member is negative, long directions at -1 to -3, short at -4 to -6, then None -7 and Both
''' -8, so none overlaps a zero or positive value.
''' </summary>
<Guid("A6FCD69B-BD60-4622-8699-DF9A34731E84")>
Public Enum enuPatternDirection

    enuLongCurrent = -1
    enuLongRecent = -2
    enuLongDistant = -3
    enuShortCurrent = -4
    enuShortRecent = -5
    enuShortDistant = -6
    enuNone = -7    'Vote direction for No vote.
    enuBoth = -8    'Both long and shorts

End Enum

<Guid("91965D9A-8863-4B41-9334-41A9970325F6")>
Public Enum enuPriceScalePosition    ' Position of price scale when calculating label
    enuPriceScaleRight = 0
    enuPriceScaleLeft = 1
End Enum

''' <summary>
''' Time-based periods are 0 to 6 and the alternative bar types are -7 to -1, so the sign separates
''' the two families; -100 sits far below both.
''' </summary>
<Guid("83AC774E-36FA-4D6D-9FE1-AB3D486EC17D")>
Public Enum enuPeriodicity ' modified for drawing tool

    enuPeriodInvalid = -100
    enuPeriodHeikinAshi = -7 ' Heikin Ashi bars
    enuPeriodPointAndFigure = -6
    enuPeriodRenko = -5          ' renko bars
    enuPeriodKagi = -4          ' kagi line
    enuPeriodThreeLineBreak = -3         ' three line break
    enuPeriodRange = -2              ' range period
    enuPeriodVolume = -1
    enuPeriodTicks = 0
    enuPeriodMinutes = 1
    enuPeriodDaily = 2
    enuPeriodWeekly = 3
    enuPeriodMonthly = 4
    enuPeriodQuarterly = 5          ' quarterly period used in OMWL
    enuPeriodYearly = 6
    enuPeriodAll = 255 ' used to indicate that all positive values are OK

End Enum

''' <summary>
''' Values run implicitly 0 to 9; names overlap enuTrendlineProp but numbers differ
''' (enuLinePropDate1 is 3 here and 103 there), so the two enums must not be cast into each other.
''' </summary>
<Guid("17D91A83-905E-49FD-8EBE-E3B09D0E8A71")>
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

<Guid("490B2C3B-753C-4C22-B05C-044FC716EA7C")>
Public Enum enuPivotPointType

    enuPeak
    enuValley
    enuAny

End Enum

'Mirror IB
<Guid("D6352605-EF65-432C-B102-79038D71B17B")>
Public Enum enuPlaceOrderResult 'mirror enuPortSimStatus

    ''' <summary>
    ''' Success is 0, so a zero test separates it from the ten other results, which run implicitly
    ''' from UnknownError 1 to PreSubmitted 10.
    ''' </summary>
    enuPlaceOrderResultSuccess
    enuPlaceOrderResultUnknownError
    enuPlaceOrderResultUnknownSymbol
    enuPlaceOrderResultNotEnoughMoney
    enuPlaceOrderResultInvalidOrder
    enuPlaceOrderResultCantShort
    enuPlaceOrderResultNotUpTick

    'Mirror IB
    enuPlaceOrderResultRejected
    enuPlaceOrderResultPendingSubmit
    enuPlaceOrderResultPendingCancel
    enuPlaceOrderResultPreSubmitted

End Enum

<Guid("1A77F14E-441B-46E4-BD7C-8C1BF1D1FC44")>
Public Enum enuPlotScale

    enuPlotScaleCustom = 0   ' Custom scale
    enuPlotScalePrice = 1    ' Price scale
    enuPlotScaleVolume = 2   ' Volume scale

End Enum

<Guid("2523CE70-CC05-4848-B2C9-F3E755F379E8")>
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
    ''' enuNumPlotTypes is one past the last type (Measurement = 7), so an array of 0 To
    ''' enuNumPlotTypes - 1 holds one slot per type.
    ''' </summary>
    enuNumPlotTypes = 8

End Enum

<Guid("284A751C-7C14-4738-B844-D69BE2BB5DCE")>
Public Enum enuPortSimCompareField

    enuNone
    ''' <summary>
    ''' enuStart and enuEnd are aliases, not new fields: enuStart = enuNone = 0, enuLongShort then
    ''' becomes 1 and enuStrategy 16, so a loop from enuStart to enuEnd visits 17 values including
    ''' enuNone.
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
    enuEnd = enuStrategy

End Enum

<Guid("1A9A8C86-9AD2-469A-84DD-7B5858AFEFA9")>
Public Enum enuPositionUnit

    enuDollars
    enuShares

End Enum

<Guid("0753EDCF-B1A2-4CAD-9DCA-D6F029B16A9B")>
Public Enum enuPrice

    ''' <summary>
    ''' Fields are 1 to 7 with Invalid = -1; 0 has no name, so an unassigned variable of this type
    ''' matches no member.
    ''' </summary>
    enuInvalid = -1
    enuOpen = 1
    enuHigh = 2
    enuLow = 3
    enuClose = 4
    enuVolume = 5
    enuOpenInterest = 6
    enuAdjustedClose = 7

End Enum

<Guid("4D23A504-ABB0-407C-9173-080A84713214")>
Public Enum enuPriceUnit

    enuPriceUnitNone
    enuPriceUnitATR
    enuPriceUnitPercent
    enuPriceUnitPoints
    enuPriceUnitPip

End Enum

<Guid("95F214DF-C7E2-4F51-903B-FF086C829272")>
Public Enum enuPriority
    ''' <summary>
    ''' A lower number means a higher priority, with High = 0, and System = 3 orders after Low
    ''' numerically.
    ''' </summary>
    enuPriorityHigh = 0
    enuPriorityNormal = 1
    enuPriorityLow = 2
    enuPrioritySystem = 3
End Enum

<Guid("971422CC-6752-449D-9AE1-CB02FDE1E28F")>
Public Enum enuProcessRequire

    ''' <summary>
    ''' Each requirement is its own bit, so they combine with Or and are tested with And; None = 0
    ''' sets no bit. For example SameProfile Or NoUserInteraction = 4 + 128 = 132.
    ''' </summary>
    None = 0
    NotInDataEvent = 1
    NotInAnalysisEvent = 2
    SameProfile = 4
    SameMode = 8
    ''' <summary>
    ''' ALL = 1 Or 2 Or 4 Or 8 = 15 covers only the four checks above it; flags from &amp;H10 upward
    ''' are never part of ALL and must be added explicitly.
    ''' </summary>
    ALL = (NotInDataEvent Or NotInAnalysisEvent Or SameProfile Or SameMode)
    AllowDuringExiting = &H10
    AllowOnlyOnce = &H20
    EmptyCallstack = &H40
    NoUserInteraction = &H80      'Force so no user input is required. example ThrowException is pretty popup will ask to do "yes/no"
    AlwaysRunThroughTheQueue = &H100    'Force the code to be run in the Queue even if no conflict. Use when the code is time consuming

End Enum

<Guid("BA6F4273-5330-4C90-A6F4-A6B69698E366")>
Public Enum enuProfileMode

    ''' <summary>
    ''' Invalid = -1 keeps the real modes at 0 to 2; enuProfileType below follows the same pattern.
    ''' </summary>
    enuInvalid = -1
    enuEOD = 0
    enuRT = 1
    enuTest = 2

End Enum


<Guid("30E43A6F-5388-4DA9-A890-3C62069984A8")>
Public Enum enuProfileType

    enuInvalid = -1
    enuStocks = 0
    enuFutures = 1
    enuFunds = 2

End Enum

<Guid("441C133A-D76A-45ED-BFAE-653E02E040B2")>
Public Enum enuRTStartup

    enuAlways = 0
    enuRTProfile = 1
    enuManual = 2

End Enum

<Guid("5E7B7713-CF03-42A4-BC61-CB045E86C8F5")>
Public Enum enuRTStatistic

    ''' <summary>
    ''' Statistics run 1 to 22 with no zero member.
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

<Guid("3E39DBCE-E914-4390-B260-9CE69065C67F")>
Public Enum enuRTStatusCode

    ''' <summary>
    ''' Only Failure has an explicit value and the rest count up from it, so NotInitialized = 0,
    ''' Success = 1 and Reconnecting = 14; inserting a member shifts every later code.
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

<Guid("711CEF60-C6C8-4DC6-B856-554F36744063")>
Public Enum enuRecalcChart

    enuRecalcChartSystemPlot = 1
    enuRecalcChartRefresh = 2
    ''' <summary>
    ''' All = 3 equals SystemPlot 1 Or Refresh 2, so And with either single value is nonzero for
    ''' All.
    ''' </summary>
    enuRecalcChartAll = 3

End Enum

<Guid("505AA450-C5FA-4AB6-84E6-2CEEC9FD1A8D")>
Public Enum enuReleaseType
    ''' <summary>
    ''' Values rise from 0 to 4 in listed order, so a comparison such as &gt;= PRERELEASE selects
    ''' both pre-release and official builds.
    ''' </summary>
    ALPHARELEASE = 0
    BETARELEASE = 1
    AUTOBUILD = 2
    PRERELEASE = 3 'Weekly Release = 3
    OFFICIALRELEASE = 4
End Enum

<Guid("E300C0E3-014C-48E4-BF8C-ABD9401C4FBE")>
Public Enum enuReportTypes
    ''' <summary>
    ''' Implicit 0 to 21, 22 report kinds, so a report's value is its position in this list.
    ''' </summary>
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

<Guid("A48B366C-05A9-4072-A245-F0D6666B12F7")>
Public Enum enuScanList
    enuScanListAll = 0
    enuScanListCurrent = 1
    enuScanListMySymbols = 2
    enuScanListSpecific = 3
    enuScanListFocusList = 4
End Enum

<Guid("FF0A6F9E-E412-4993-A85B-5299EF6621BA")>
Public Enum enuSeasonalityFloatingPeriod
    ''' <summary>
    ''' Values 0 to 4 here do not match enuPeriodicity (Daily is 4 here but 2 there), so the two
    ''' enums are not interchangeable.
    ''' </summary>
    enuYearly
    enuQuarterly
    enuMonthly
    enuWeekly
    enuDaily
End Enum

<Guid("52FACF9C-8E3D-42A8-B764-169709B85D9B")>
Public Enum enuSeasonalityPeriodicity
    ''' <summary>
    ''' Quarterly is explicitly 0 and the rest follow implicitly up to HourOfDay = 7.
    ''' </summary>
    enuSeasonalityQuarterly = 0
    enuSeasonalityMonthly
    enuSeasonalityWeekOfYear
    enuSeasonalityWeekOfQuarter
    enuSeasonalityDayOfMonth
    enuSeasonalityDayOfWeek
    enuSeasonalityHourOfWeek
    enuSeasonalityHourOfDay
End Enum

<Guid("6FCA8A0A-A43E-4FD4-948A-4D1A70E3148F")>
Public Enum enuSectorPlacement
    enuAuto = 0
    enuMaxRows = 1
    enuMaxCols = 2
End Enum


<Guid("18A7ADEE-BB2F-4F43-A846-A92757B28027")>
Public Enum enuService

    ''' <summary>
    ''' Services are the bits 1, 2 and 4; All = 65535 sets all sixteen low bits, so All And any
    ''' single service is nonzero.
    ''' </summary>
    enuServiceQuotes = 1     'Supports Real-Time Quotes
    enuServiceIntraday = 2   'Supports Intraday Bars
    enuServiceHistorical = 4  'Supports Historical EOD Data
    enuServiceAll = 65535  'Supports ALL

End Enum

<Guid("376A53C1-8828-41D3-A895-8CB67A2AC257")>
Public Enum enuSignalAlertDirections
    ''' <summary>
    ''' Both is 0 here, whereas enuTradeTypes uses 3 for both directions.
    ''' </summary>
    Both = 0
    SigLong = 1
    SigShort = 2
End Enum

<Guid("479FF5CF-D7B7-4756-9A6F-6F4B186998B0")>
Public Enum enuSignals
    ''' <summary>
    ''' Each signal is a single bit, so one value can hold several, e.g. Long Or PendingLong = 1 +
    ''' 4096 = 4097; the partial buy and sell bits are 2^28 and 2^29.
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
    enuSignalsPartialBuy = 268435456
    enuSignalsPartialSell = 536870912
End Enum

<Guid("F7C2A00C-92E6-4F17-8531-12F5932B5388")>
Public Enum enuSimulationPeriod
    ''' <summary>
    ''' BackTest is 0 here but 1 in enuTestPeriod, and Both is 2 here; converting between the two
    ''' needs an explicit mapping.
    ''' </summary>
    enuBackTest = 0
    enuForwardTest = 1
    enuBoth = 2
    enuDateRange = 3
End Enum

<Guid("01E7E1B2-3823-4B55-B89F-79AB5BA13B06")>
Public Enum enuSortType
    enuDataSingle = 0
    enuDataInteger = 1
    enuDataString = 2
End Enum

Public Enum enuSpreadOperation
    ''' <summary>
    ''' Operations are 0 to 6, with each AB and BA order a separate value.
    ''' </summary>
    None
    Addition
    SubtractionAB
    SubtractionBA
    Multiplication
    DivisionAB
    DivisionBA
End Enum

<Guid("19A20931-66DC-4739-8677-6F1989AF9FA1")>
Public Enum enuStops

    ''' <summary>
    ''' Each stop code is a multiple of 16, from 16 (1 × 16) to 496 (31 × 16), so the lowest four
    ''' bits are always zero; 160 to 208, 464 and 480 are unused.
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
    enuStopMovAvgXOver = 256   ' moving average cross over
    enuStop2MovAvgXOver = 272   ' 2 moving averages cross over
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

<Guid("C07BE596-7349-4CA9-91D6-D11951FBD7F0")>
Public Enum enuStrategyExitType

    ''' <summary>
    ''' Any = 0 here and in enuStrategyOptimizationType below, with the specific choices at 1 and 2.
    ''' </summary>
    enuAny = 0
    enuMechanical = 1
    enuNextPivotPoint = 2

End Enum

<Guid("49DBD1AB-E13E-4A92-B28A-F48D445A497C")>
Public Enum enuStrategyOptimizationType

    enuAny = 0
    enuNonOptimized = 1
    enuOptimized = 2

End Enum

Public Enum enuSymPairRatioMethod
    PriceRatio
    BetaRatio
    Division
    ATRRatio
    SDRRatio
End Enum

<Guid("30091837-0A43-4075-B704-3E7FCA21084D")>
Public Enum enuSymbolClass
    ''' <summary>
    ''' Classes are bits 1 to 8 and Invalid = 0 is the empty combination, so an optionable ETF is 4
    ''' Or 8 = 12.
    ''' </summary>
    enuInvalid = 0
    enuDefault = 1
    enuGroup = 2
    enuETF = 4
    enuOptionable = 8
End Enum

<Guid("FB60E096-66E8-475A-9CC9-BA9BAF4126D7")>
Public Enum enuSymbolCommand

    ''' <summary>
    ''' Sixteen single-bit commands from 1 to 32768 combine with Or into one request, e.g. Analyze
    ''' Or RunStrategies = 32 + 64 = 96.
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
    enuSymbolCalculateSystemColumns = 32768


End Enum

<Guid("D845F2DF-0256-4107-9B0D-BB8D2ADD720B")>
Public Enum enuSymbolSource

    enuPortfolio = 0
    enuSymbolList = 1
    enuSymbol = 2

End Enum

<Guid("D92F073F-8B4C-48AB-B42C-FD8A7F1DDBE1")>
Public Enum enuSymbolTestPriority

    ''' <summary>
    ''' Implicit 0 to 9, Chart first and Bulk last, so moving a member changes its number and any
    ''' numeric ranking.
    ''' </summary>
    enuPriorityChart
    enuPriorityManualTest
    enuPriorityTrain     'for large/train background process
    enuPriorityBulkChartPendingSignal
    enuPriorityBulkChartOpenTrade
    enuPriorityBulkPendingSignal
    enuPriorityBulkOpenTrade
    enuPriorityBulkChartNoPendingSignal
    enuPriorityBulkNewSignal
    enuPriorityBulk

End Enum

<Guid("8B89FA13-761A-423B-B67F-6DE660D8394A")>
Public Enum enuSymbolType

    ''' <summary>
    ''' Invalid = -1 makes NotSet 0, and the kinds then count up to OptionableEquityV2 = 14.
    ''' </summary>
    enuSymbolTypeInvalid = -1
    enuSymbolTypeNotSet
    enuSymbolTypeStock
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


<Guid("FC518381-EB41-4ECD-BCF4-C6C42C8BACAC")>
Public Enum enuSystemClass

    enuSystemClassOscillator = 0
    enuSystemClassMovingAverage
    enuSystemClassTrend
    enuSystemClassPattern
    enuSystemClassDivergence

End Enum

<Guid("F81E902B-1D40-482A-B420-65782C19B43C")>
Public Enum enuSystemPlotType

    ''' <summary>
    ''' These are sequence values, not flags: Both = 2, while Full Or Annotation would be 0 Or 1 =
    ''' 1.
    ''' </summary>
    enuSystemPlotTypeNone = -1
    enuSystemPlotTypeFull = 0
    enuSystemPlotTypeAnnotation
    enuSystemPlotTypeBoth

End Enum

<Guid("DE85CB47-253F-4C6C-9A76-BF25188C60C4")>
Public Enum enuSystemPalette
    enuSystemPaletteGreen = 0
    enuSystemPaletteBrightPurple
    enuSystemPaletteDarkRed
    enuSystemPaletteDarkGrey
    enuSystemPaletteBrightRed
    enuSystemPaletteWhite
    enuSystemPaletteBlue
End Enum

<Guid("91F2B9AD-ADF7-485B-9C79-D76A4F770A7E")>
Public Enum enuSystemSignalsMethod

    enuSystemSignalsMethodOFF = 0
    enuSystemSignalsMethodANY
    enuSystemSignalsMethodALL
    enuSystemSignalsMethodPERCENT

End Enum

<Guid("08825A2E-EB6A-431C-9F1B-0B5EE122E595")>
Public Enum enuTargetMethod

    enuTargetFibonacci = 0
    enuTargetTirone
    enuTargeFibExtensions
    enuTargetCustom

End Enum

<Guid("E8400824-D2E8-4F5F-9E3F-E595A3CC1ECA")>
Public Enum enuTargetMode

    ''' <summary>
    ''' Auto = 3 is numerically Long Or Short (1 Or 2).
    ''' </summary>
    enuNone = 0
    enuLong = 1
    enuShort = 2
    enuAuto = 3    ' long or short, based on current gain/loss

End Enum

<Guid("D7536D8F-0F4A-4538-8F48-6F8B51E0C107")>
Public Enum enuTerm

    ''' <summary>
    ''' Short, Medium and Long are 0 to 2, usable as zero-based indexes, with None = -1 outside that
    ''' range.
    ''' </summary>
    enuTermNone = -1
    enuTermShort = 0
    enuTermMedium = 1
    enuTermLong = 2

End Enum

<Guid("E85D915C-CBB0-4DDF-BAD5-F33212CC939B")>
Public Enum enuTestPeriod As Byte
    ''' <summary>
    ''' The underlying type is Byte; NotSet = 0 and None = 3 are distinct values.
    ''' </summary>
    enuNotSet = 0
    enuBackTest = 1
    enuForwardTest = 2
    enuNone = 3
End Enum

<Guid("02F948E5-C918-44C7-B8BE-65AA3FBCEB90")>
Public Enum enuTestPeriodType

    enuTestPeriodTypeFloating
    enuTestPeriodTypeFixed

End Enum

<Guid("671F5A58-A581-4B46-B3D6-33C7E150733A")>
Public Enum enuTextAlign

    ''' <summary>
    ''' Left, Top and NoUpdateCP are all 0, the defaults of their groups, and cannot be detected
    ''' with And. Choices combine with Or, e.g. Right Or Bottom = 2 + 8 = 10; Center = 6 shares the
    ''' bit 2 with Right, so Center must be compared whole.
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

<Guid("2CAB9CED-3524-4128-8696-D26D373E0DDB")>
Public Enum enuTextFormat

    ' enuTextFormat for DrawText.
    enuTextFormatLeftTop = 0
    ''' <summary>
    ''' Combined names are the Or of their parts: RightBottom = Right Or Bottom = 2 + 8 = 10 and
    ''' Center = HCenter Or VCenter = 1 + 4 = 5, while LeftTop, Left and Top are all 0.
    ''' </summary>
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

    ''' <summary>
    ''' Options from 16 upward are single bits added to any alignment, e.g. SingleLine Or VCenter Or
    ''' EndEllipsis = 32 + 4 + 32768 = 32804.
    ''' </summary>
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

<Guid("71081CC0-7071-4C73-B181-1FB55AC79BD5")>
Public Enum enuTrackType

    enuTrackTypeVote = 0
    enuTrackTypeSystem
    enuTrackTypeFilter

End Enum

<Guid("7ECDADCF-6773-4FC6-A63F-83E635EA82B7")>
Public Enum enuTradeTypes

    ''' <summary>
    ''' Shorts = 1 and Longs = 2 are separate bits and Both = 3 is their Or, so a value And enuLongs
    ''' is nonzero for Longs and Both.
    ''' </summary>
    enuShorts = 1 + 0
    enuLongs = 0 + 2
    enuBoth = 2 + 1

End Enum

<Guid("218EF168-4BAE-4F80-A147-03C92B7670B3")>
Public Enum enuTradingSession
    enuInvalid = 0
    enuRTH = 1
    enuPreMarket = 2
    enuPostMarket = 3
End Enum

<Guid("4503D673-0069-4045-A42B-BE7BF932F4A7")>
Public Enum enuTrendlineProp As Short

    ''' <summary>
    ''' The underlying type is Short, and starting at 100 numbers Style through InRange as 100 to
    ''' 111.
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

<Guid("E10F2992-3C66-4060-A2F8-0D3048C3AC15")>
Public Enum enuUnitType
    ''' <summary>
    ''' Price = 1 and Return = 2, leaving 0 unnamed.
    ''' </summary>
    enuUnitPrice = 1
    enuUnitReturn
End Enum
