' Declares the shared enumerations used across the program for event priorities, time zones,
' drawing and graph objects, market data fields, orders, program modes, commands and error codes.
' Most enums carry a GuidAttribute from System.Runtime.InteropServices, which gives them a fixed
' COM identity, so their names and numbers form a shared contract. Several enums bound a range
' with First/Last or Min/Max aliases that share a value with a real member, so code can loop or
' range-check over the members. Others are bit flags meant to be combined with Or and tested with
' And. Some blocks are marked as having to match enums in other components, so existing numbers
' must not be changed.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("0843757E-9C8E-44FD-9A43-4B80A87A86B0")> _
Public Enum enuEventPriority
    ''' <summary>
    ''' Min, Highest and Priority0 are aliases for 0, and None, Lowest and Max are aliases for 1, so
    ''' a smaller number means a higher priority. Read with the two limits noted here, a priority p
    ''' is raised when Min &lt;= p &lt; None, which with these values admits only 0; a priority of 1
    ''' equals None and is not raised.
    ''' </summary>
    enuPriorityMin = 0 'nothing less than this priority is raised
    enuPriorityHighest = 0
    enuPriority0 = 0
    enuPriorityNone = 1 'nothig equal or above this priority is raised
    enuPriorityLowest = 1
    enuPriorityMax = 1
End Enum

<Guid("95A532D8-B23C-4D4C-A7DD-8A95E0E55ED7")> _
Public Enum enuNSTimeZone
    ''' <summary>
    ''' Invalid at -1 lies outside First..Last, so a range check written against those two aliases
    ''' rejects it without a special case.
    ''' </summary>
    enuTZInvalid = -1
    ''' <summary>
    ''' First shares 0 with System and Last shares 74 with Tonga, so a loop from enuTZFirst to
    ''' enuTZLast visits 75 entries, including the System entry.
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
    enuTZLast = 74
End Enum

<Guid("2FD347D3-B79D-478D-98DD-E5B31B6F3E79")> _
Public Enum enuListRunOptions
    ''' <summary>
    ''' Numbering starts at 1, so a variable left at its default of 0 holds no named member.
    ''' </summary>
    enuCurrentList = 1
    enuAllListsInProfile = 2
End Enum

<Guid("ED2D6C6D-872A-488F-ABB7-8C09B59F3260")> _
Public Enum enuDrawCommand
    ''' <summary>
    ''' Values run from 0 to 37 with no gaps, and Pointer at 0 is what an unassigned variable holds.
    ''' </summary>
    enuDrawPointer = 0
    enuDrawSupport = 1
    enuDrawRay = 2
    enuDrawLine = 3
    enuDrawSegment = 4
    enuDrawAlert = 5
    enuDrawEights = 6
    enuDrawFibonacciRetracement = 7
    enuDrawRewardRisk = 8
    enuDrawText = 9
    enuDrawLongSignal = 10
    enuDrawShortSignal = 11
    enuDrawReinforcingLongSignal = 12
    enuDrawReinforcingShortSignal = 13
    enuDrawDelete = 14
    enuDrawPriceMagnet = 15
    enuDrawProp = 16
    enuDrawPublish = 17
    enuDrawFulcrum = 18
    ''' <summary>
    ''' Members 19 to 23 drop the enuDraw prefix but continue the same numeric sequence.
    ''' </summary>
    enuRegressionChannel = 19
    enuPitchfork = 20
    enuFibonacciArc = 21
    enuGannFan = 22
    enuTironeLevels = 23
    enuDrawCycleLines = 24
    enuDrawFibonacciExt = 25
    enuDrawArc = 26
    enuDrawEllipse = 27
    enuDrawRectangle = 28
    enuDrawParallelLines = 29
    enuDrawVLine = 30
    enuDrawArrow = 31
    enuDrawTarget = 32
    enuDrawInRange = 33
    enuDrawOutRange = 34
    enuDrawSineWave = 35
    enuDrawSupResAlert = 36
    enuDrawEightsAlert = 37
End Enum

<Guid("71544D50-9319-4593-86D5-CAA877DF0C46")> _
Public Enum enuFulcrumProp
    'IMPORTANT
    'THE FOLLOWING MUST MATCH THE VALUES IN enuLinePropProp & enuCurvePropProp ENUMS IN OTHds
    'AND the SIZE IS FIXED, nothing can be added until after this entire block
    enuLinePropTradingCushionWidth = 200
    ''' <summary>
    ''' The trading cushion, the fulcrum cushion and the fulcrum line each take three consecutive
    ''' slots in width, color, style order: 200-202, 203-205 and 206-208.
    ''' </summary>
    enuLinePropTradingCushionColor = 201
    enuLinePropTradingCushionStyle = 202
    enuLinePropFulcrumCushionWidth = 203
    enuLinePropFulcrumCushionColor = 204
    enuLinePropFulcrumCushionStyle = 205
    enuLinePropFulcrumWidth = 206
    enuLinePropFulcrumColor = 207
    enuLinePropFulcrumStyle = 208

    ''' <summary>
    ''' Two anchor dates and their midpoint take 209-211, and the matching anchor prices and
    ''' midpoint take 212-214, in the same order.
    ''' </summary>
    enuLinePropDate1 = 209
    enuLinePropDate2 = 210
    enuLinePropDateMid = 211

    enuLinePropPrice1 = 212
    enuLinePropPrice2 = 213
    enuLinePropPriceMid = 214

    enuLinePropTag = 215

    'PRIVATE START
    enuLinePropTradingCushion = 216
    ''' <summary>
    ''' The private block runs from 216 to 228 with no gaps, directly after Tag at 215. Because the
    ''' size of the shared block is fixed, the shared part is 200-215 (16 members), and any new
    ''' member belongs after 228.
    ''' </summary>
    enuLinePropFulcrumCushion = 217
    enuLinePropTradingCushionUnit = 218
    enuLinePropFulcrumCushionUnit = 219
    enuLinePropTradingCushionActive = 220
    enuLinePropFulcrumCushionActive = 221
    enuLinePropATRPeriods = 222
    enuLinePropTradeCondition = 223
    enuLinePropDateActivated = 224
    enuLinePropDateExpired = 225
    enuLinePropExpired = 226
    enuLinePropEditingTradingParams = 227
    enuLinePropEndTBO = 228
    'PRIVATE END

    'STOP LINE PROPERTIES BLOCK 
End Enum

<Guid("44EB51E1-19CC-4D67-A623-7DBF141DA090")> _
Public Enum enuGraphProp
    ''' <summary>
    ''' Values run from -9999 to -9992, far from 0-12 in enuOutRangeProp and 200-228 in
    ''' enuFulcrumProp, so a single integer property id from any of these enums falls into a
    ''' distinct range.
    ''' </summary>
    enuGraphPropChartZone = -9999
    enuGraphPropDataPeriod = -9998
    enuGraphPropDataCompression = -9997
    enuGraphType = -9996
    enuGraphActive = -9995
    ''' <summary>
    ''' enuOutRangeProp also has a member named enuGraphPoints, but there it is 12 while here it is
    ''' -9994, so references must be qualified with the enum type.
    ''' </summary>
    enuGraphPoints = -9994
    enuGraphTPExchange = -9993
    enuGraphPropShowAcrossAllTimeframes = -9992
End Enum

<Guid("83A12807-2085-4EB1-9EFC-732A10327A04")> _
Public Enum enuLineStyle
    ''' <summary>
    ''' First and Last alias Solid (0) and DashDotDot (4), so a loop over them covers five styles.
    ''' </summary>
    enuLineStyleFirst = 0
    enuLineStyleSolid = 0
    enuLineStyleDash = 1
    enuLineStyleDot = 2
    enuLineStyleDashDot = 3
    enuLineStyleDashDotDot = 4
    enuLineStyleLast = 4
End Enum

<Guid("97D22722-E674-4DBF-A087-4A08BADF26F3")> _
Public Enum enuModelingDataUpdate
    ''' <summary>
    ''' Because VB initialises an enum variable to 0, a setting that was never assigned reads as
    ''' enuInvalid rather than as a real update policy.
    ''' </summary>
    enuInvalid = 0
    enuOnFirstUse = 1
    enuOpenProfile = 2
    enuManual = 3
End Enum

<Guid("A00BD62B-73DC-4742-819E-8B797BB18DD1")> _
Public Enum enuOptionType
    ''' <summary>
    ''' Unknown at 0 is what an unassigned option type holds.
    ''' </summary>
    enuUnknown = 0
    enuWeekly = 1
    enuRegular = 2
    enuQuarterly = 3
    enuIntraWeek = 4
End Enum

<Guid("ECC3120E-17A8-47AE-89EB-18AF6CFCE1DA")> _
Public Enum enuOptionsSimData
    ''' <summary>
    ''' No member has value 0, so a default-initialised variable holds an unnamed value.
    ''' </summary>
    enuModeling = 1
    enuActualLast = 2
    enuActualBidAsk = 3
    enuMeanBidAsk = 4
End Enum

<Guid("234CBE94-7E87-46B7-99A1-D81271CEA46F")> _
Public Enum enuGroupVotingMethod
    enuMajority = 1
    enuAll = 2
    enuPercentage = 3
End Enum

<Guid("86AEF43A-92FF-4683-9788-53AF930BC022")> _
Public Enum enuCommissionReference
    enuShareContract = 1
    enuTrade = 2
End Enum

<Guid("9A957C75-AB77-4559-B1F8-D3C9FAE33944")> _
Public Enum enuNTBCalcPrice
    ''' <summary>
    ''' Invalid at 0 means an unset price choice is distinguishable from Close at 1.
    ''' </summary>
    enuInvalid = 0
    enuClose = 1
    enuHighLow = 2
    enuOpenHighLowClose = 3
End Enum

<Guid("CE62E9A3-7CD5-4A01-81FB-050AB1093701")> _
Public Enum enuDPConfirmation
    ''' <summary>
    ''' TimeFrame at 0 is the value an unassigned confirmation setting takes.
    ''' </summary>
    enuDPConfirmationTimeFrame = 0
    enuDPConfirmationIndex = 1
    enuDPConfirmationSector = 2
    enuDPConfirmationGroup = 3
    enuDPConfirmationSubGroup = 4
End Enum

<Guid("0D3D3E67-AA1F-4947-B7A7-A70D3F716638")> _
Public Enum enuDirection
    ''' <summary>
    ''' Down is 0, so an unassigned direction reads as down; there is no neutral or unknown member.
    ''' </summary>
    enuDirectionDown = 0
    enuDirectionUp = 1
End Enum

Public Enum enuFilledPriceType
    FilledWithClose = 0
    FilledWithOpen = 1
    FilledWithStop = 2
    FilledWithLimit = 3
End Enum

<Guid("E0831EE4-85F3-4413-B721-2927EF2E7CBE")> _
Public Enum enuFundamentalHistoricalField
    ''' <summary>
    ''' NotSet at 0 lies outside First..Last. First aliases BasicEPS (1) and Last aliases
    ''' DaysToEarnings (14), so a First-to-Last loop visits 14 fields and skips NotSet.
    ''' </summary>
    enuNotSet = 0
    enuFirst = 1
    enuBasicEPS = 1
    enuNetIncome = 2
    enuOperatingIncome = 3
    enuCashAndEquivalents = 4
    enuFreeCashFlow = 5
    enuNetCashFromOperatingActivities = 6
    enuTotalDebtEquityRatio = 7
    enuOperatingProfit = 8
    enuOperatingIncomeBeforeDepreciation = 9
    enuGrossMargin = 10
    enuLTMProfitMarginFromTotalOperations = 11
    enuEarningsDate = 12
    enuEarningsEstimate = 13
    enuDaysToEarnings = 14
    enuLast = 14
End Enum

<Guid("673FDBF8-DE39-4904-9A0A-BEA2ED4E3F59")> _
Public Enum enuGlobalCurrencyIndicator
    ''' <summary>
    ''' Invalid at 0 keeps an unassigned indicator apart from the three real cases, which are 1 to
    ''' 3.
    ''' </summary>
    enuInvalid = 0
    enuGlobalCurrencyBase = 1
    enuGlobalCurrencyCounter = 2
    enuGlobalCurrencyNotPresent = 3
End Enum

<Guid("2FB38CE5-9B54-4DFA-9008-9FF6F7A9ACD5")> _
Public Enum enuGraphType
    ''' <summary>
    ''' These numbers do not line up with enuDrawCommand for the same shape. For example, Text is 1
    ''' here but 9 there, Pitchfork is 19 here but 20 there, and Arc is 28 here but 26 there.
    ''' Converting between the two enums therefore needs an explicit mapping, not a numeric cast.
    ''' </summary>
    enuGraphTypeOther = 0
    enuGraphTypeText = 1
    enuGraphTypeLine = 2
    enuGraphTypeSegment = 3
    enuGraphTypeRay = 4
    enuGraphTypeSupport = 5
    enuGraphTypeSystem = 6
    enuGraphTypeEights = 7
    enuGraphTypeAlert = 8
    enuGraphTypeSignalsArray = 9
    enuGraphTypeSignal = 10
    enuGraphTypeZigZag = 11
    enuGraphTypeFibonacciRetracement = 12
    enuGraphTypeRewardRisk = 13
    enuGraphTypePatternAssistant = 14
    enuGraphTypeChart = 15
    enuGraphTypeEquityCurve = 16
    enuGraphTypeFulcrum = 17
    enuGraphTypeStrategyFinderCurve = 18 'HOTFIX 2825 
    enuGraphTypePitchfork = 19
    enuGraphTypeRegressionChannel = 20
    enuGraphTypeFibonacciArc = 21
    enuGraphTypeGannFan = 22
    enuGraphTypeTironeLevels = 23
    enuGraphTypeCycleLines = 24
    enuGraphTypeFibonacciExt = 25
    enuGraphTypeRectangle = 26
    enuGraphTypeEllipse = 27
    enuGraphTypeArc = 28
    enuGraphTypeParallelLines = 29
    enuGraphTypeArrow = 30
    enuGraphTypeVLine = 31
    enuGraphTypeTarget = 32
    enuGraphTypeInsideRange = 33
    enuGraphTypeOutsideRange = 34
    enuGraphTypeSineWave = 35
End Enum

<Guid("46204579-C75D-4CB6-959E-E08D098143F0")> _
Public Enum enuLeverageMode
    ''' <summary>
    ''' Invalid is -1, below NotSet at 0, so a field that was never assigned reads as NotSet rather
    ''' than Invalid.
    ''' </summary>
    enuInvalid = -1
    enuNotSet = 0
    enuIncreaseNumberOfTrades = 1
    enuIncreaseTradeSize = 2
End Enum

<Guid("66436F19-6CE3-4C52-AA9B-74A6EFAA0F86")> _
Public Enum enuMode
    ''' <summary>
    ''' STARTUP_MODE at 0 is the value an unassigned mode variable holds.
    ''' </summary>
    STARTUP_MODE = 0
    REAL_MODE = 1
    LAB_MODE = 2
    GAME_MODE = 3
    AUTO_MODE = 4
    WELCOME_MODE = 5
    MARKET_MODE = 6
    SIGNALS_MODE = 7
    TRADES_MODE = 8
    REMOTE_MODE = 9
    SIMULATION_MODE = 10
    HOT_STRATEGY_FINDER_MODE = 11 'HOTFIX 2822
End Enum

Public Enum enuMoneyZoneBoundaries
    ''' <summary>
    ''' No values are given, so members number 0 to 3 in declaration order. Reordering or inserting
    ''' a member changes the meaning of every value after it.
    ''' </summary>
    enuDefault
    enuWeekly
    enuMonthly
    enuQuartly
End Enum

<Guid("C6B685BA-71D8-4F37-856D-D1490DCC8C1E")> _
Public Enum enuMoneyZoneHistorical
    ''' <summary>
    ''' Historical at 0 is the default for an unassigned variable.
    ''' </summary>
    enuHistorical = 0
    enuCurrent = 1
    enuAll = 2
End Enum

<Guid("A16939D0-963B-4686-82E6-CFD924829B5C")> _
Public Enum enuMoneyZoneUnit
    ''' <summary>
    ''' None at 0 is the default for an unassigned unit.
    ''' </summary>
    enuMoneyZoneUnitNone = 0
    enuMoneyZoneUnitTicksPerIncrement = 1
    enuMoneyZoneUnitPointsPerIncrement = 2
    enuMoneyZoneUnitIncrements = 3
End Enum

<Guid("1CA0530D-CFC1-4F17-9F7B-AC1E205A197A")> _
Public Enum enuField
    ''' <summary>
    ''' Each member is a distinct power of two, so a set of fields is one Integer built with Or. For
    ''' example, enuFieldBid Or enuFieldAsk = 32 + 64 = 96, and (mask And enuFieldAsk) &lt;&gt; 0
    ''' tests whether Ask is present.
    ''' </summary>
    enuFieldOpen = 1
    enuFieldHigh = 2
    enuFieldLow = 4
    enuFieldLast = 8
    enuFieldPrevClose = 16
    enuFieldBid = 32
    enuFieldAsk = 64
    enuFieldVolume = 128
    enuFieldOpenInt = 256
    enuFieldTradeSize = 512
    enuFieldBidSize = 1024
    enuFieldAskSize = 2048
    enuFieldBidExchange = 4096
    enuFieldAskExchange = 8192
    enuFieldTradeTime = 16384
    enuField52WeekHigh = 32768
    enuField52WeekLow = 65536
    enuFieldNet = 131072
    enuFieldNetPct = 262144
    enuFieldBidIndicator = 524288
    enuFieldSymbolType = 1048576
    enuFieldExLast = 2097152
    enuFieldClose = 4194304
    enuFieldBidTime = 8388608
    enuFieldAskTime = 16777216
    ''' <summary>
    ''' All is 2147483647, the largest Integer, with every bit below the sign bit set. A mask of All
    ''' therefore passes an And test for any of the 25 named single-bit fields (1 through 16777216).
    ''' </summary>
    enuFieldAll = 2147483647
End Enum

<Guid("80FE611A-958F-433A-BEB8-F4F6B26D5702")> _
Public Enum enuFieldType
    ''' <summary>
    ''' Values run from 0 to 7, with String at 0 as the default.
    ''' </summary>
    enuFieldTypeString = 0
    enuFieldTypeDate = 1
    enuFieldTypeBoolean = 2
    enuFieldTypeLong = 3
    enuFieldTypeSingle = 4
    enuFieldTypeDouble = 5
    enuFieldTypeBinary = 6
    enuFieldTypeAutoPrune = 7
End Enum

<Guid("8AE64407-76C0-405F-AFE5-4D8B1B85D818")> _
Public Enum enuFLGrid
    ''' <summary>
    ''' Flags are powers of two from 1 to 32, so grids combine with Or. For example, GRID_FOCUS Or
    ''' GRID_WATCH = 1 + 16 = 17.
    ''' </summary>
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32
End Enum

<Guid("D7AA19DE-F3DD-40B7-9DC2-41700E98DA74")> _
Public Enum enuDPCalculationType
    ''' <summary>
    ''' Only the first member has an explicit value. The rest count up from it, so TrendLines is 2
    ''' and DynamicTarget is 12, and inserting a member mid-list renumbers everything after it.
    ''' </summary>
    enuDPCalculationTypeVolatility = 1
    enuDPCalculationTypeTrendLines
    enuDPCalculationTypePivotPoints
    enuDPCalculationTypeMedian
    enuDPCalculationTypeSimpleMovAvg
    enuDPCalculationTypeCOTNetLongData
    enuDPCalculationTypePointAndFigure
    enuDPCalculationSWLevels
    enuDPCalculationEquityCurve
    enuDPCalculationOptionPLCurve
    enuDPCalculationWildersPivots
    enuDPCalculationDynamicTarget
End Enum

<Guid("91A32AF8-B80C-4346-97D8-BE6EF470CD19")> _
Public Enum enuHigherTimeframesMethod
    enuInvalid = 0
    enuAlign = 1
    enuUsePreviousBar = 2
    enuUseCurrentBar = 3
End Enum

<Guid("54F3F8EE-830E-4D79-B0C4-C495E9BE0338")> _
Public Enum enuOrderTransactions
    ''' <summary>
    ''' Values run from 1 to 6. None sits at 5, between Cover and InLong, so it cannot be used as an
    ''' end marker.
    ''' </summary>
    enuOrderTransactionsBuy = 1
    enuOrderTransactionsSell = 2
    enuOrderTransactionsSellShort = 3
    enuOrderTransactionsCover = 4
    enuOrderTransactionsNone = 5
    enuOrderTransactionsInLong = 6
End Enum

<Guid("3423A091-FBF5-461A-AE7A-DBDDFCAB2B38")> _
Public Enum enuOrderModification
    ''' <summary>
    ''' Success is 0 and the failures are positive here, whereas enuErrorCode uses negative numbers
    ''' for failures.
    ''' </summary>
    enuOrderModificationSuccess = 0
    enuOrderModificationUnknownError = 1
    enuOrderModificationAlreadyExecuted = 2
    enuOrderModificationUnknownOrder = 3
End Enum

<Guid("8BD4587B-9F3C-4A5B-BA18-1F8CD29D92DF")> _
Public Enum enuOrderTimeFrame
    ''' <summary>
    ''' Values run from 1 to 5, so 0 names no time frame.
    ''' </summary>
    enuOrderTimeFrameGoodForDay = 1
    enuOrderTimeFrameGoodTillCancelled = 2
    enuOrderTimeFrameGoodForDayAfterHours = 3
    enuOrderTimeFrameGoodTillCancelledAfterHours = 4
    enuOrderTimeFrameImmediateOrCancel = 5
End Enum

<Guid("B92A02F7-2BD7-4272-B024-F451C3E99673")> _
Public Enum enuFillStyle
    enuFillStyleTransparent = 1
    enuFillStyleOpaque = 2
End Enum

<Guid("0FF8CFA0-95EE-4FE2-AD59-8D07A1CBA9CD")> _
Public Enum enuKeyMasks
    ''' <summary>
    ''' The masks are single bits, so modifier states combine. For example, Shift plus Ctrl is 1 Or
    ''' 2 = 3, and (state And enuAltMask) &lt;&gt; 0 tests for Alt.
    ''' </summary>
    enuShiftMask = 1
    enuCtrlMask = 2
    enuAltMask = 4
End Enum

<Guid("3623BA34-4F98-422D-B1F2-348A95BFED38")> _
Public Enum enuMouseButtons
    ''' <summary>
    ''' Buttons are single bits like the key masks, so pressing left and right together gives 1 Or 2
    ''' = 3.
    ''' </summary>
    enuLeftButton = 1
    enuRightButton = 2
    enuMiddleButton = 4
End Enum

<Guid("343E37B3-D0E2-41A8-B84F-8683B1110F20")> _
Public Enum enuMousePointers
    ''' <summary>
    ''' Members are listed out of numeric order. Values 0 to 15 are each used once and Custom stands
    ''' apart at 99, so lookups must go by value, not by position.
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

<Guid("51B36E0A-CD1F-4A18-9152-9A3B29766187")> _
Public Enum enuIndicatorType
    enuIndicatorTypeUnknown = 0
    enuIndicatorTypePriceBased = 1
    enuIndicatorTypePriceEnvelope = 2
    enuIndicatorTypeZeroBased = 3
    enuIndicatorTypeOscillator = 4
    enuIndicatorTypeLevel = 5
    enuIndicatorTypeAccumulation = 6
    enuIndicatorTypeCustomFilter = 7
    enuIndicatorTypeVolumeBased = 8
End Enum

<Guid("5280E059-942C-404B-9892-97C9F6F4172C")> _
Public Enum enuNeuralNetworkPass
    ''' <summary>
    ''' No values are given, so the passes number 0 to 5 in declaration order, with Analyze at 0.
    ''' </summary>
    enuAnalyze
    enuCollectDataInitialize
    enuCollectData
    enuCollectDataFinalize
    enuTrain
    enuTrainPerSymbol
End Enum

<Guid("83F98D3F-8D37-4751-A536-89281850307E")> _
Public Enum enuFLColumnClass
    ''' <summary>
    ''' Values run from 0 to 6, with None at 0 as the default.
    ''' </summary>
    enucolumnClassNone = 0
    enuColumnClassVisual = 1
    enuColumnClassProfile = 2
    enuColumnClassDatabase = 3
    enuColumnClassIntraday = 4
    enuColumnClassMTSignal = 5
    enuColumnClassOmniVest = 6
End Enum

<Guid("AC1819EA-8CA8-483D-8B87-0257194E0DF5")> _
Public Enum enuDeleteData
    ''' <summary>
    ''' Implicit numbering gives NRecords 0, PastDate 1 and All 2.
    ''' </summary>
    enuDeleteNRecords
    enuDeletePastDate
    enuDeleteAll
End Enum

<Guid("E297E7BA-9F49-4785-8FBB-8BAD51960822")> _
Public Enum enuLineFlags As Short
    B = 22
    BF = 38
End Enum

<Guid("243AD098-DD29-455C-9E42-BDB44326205C")> _
Public Enum enuOutRangeProp As Short
    'IMPORTANT
    'THE FOLLOWING MUST MATCH THE VALUES IN enuLinePropProp & enuCurvePropProp ENUMS IN OTHds
    enuLinePropStyle = 0
    enuLinePropWidth = 1
    enuLinePropColor = 2
    enuLinePropDate1 = 3
    enuLinePropDate2 = 4
    enuLinePropPrice1 = 5
    enuLinePropPrice2 = 6
    ''' <summary>
    ''' PriceR1 and PriceR2 at 7 and 8 follow the two anchor prices, which places Tag at 9.
    ''' </summary>
    enuLinePropPriceR1 = 7
    enuLinePropPriceR2 = 8

    enuLinePropTag = 9
    enuLinePropAlert = 10
    enuLinePropAlertEnabled = 11

    enuGraphPoints = 12
End Enum

<Guid("80BC391F-CAD7-4ACB-9E72-7E3EFC803496")> _
Public Enum enuOptimizationGoal
    ''' <summary>
    ''' Values run from 0 to 2, with EndingEquity at 0 as the default goal.
    ''' </summary>
    enuEndingEquity = 0
    enuMaxAvgAnnualROI_AvgAnnualMDD = 1
    enuMaxTotalReturn_MDD = 2
End Enum

<Guid("CCB11E79-8C45-4B68-89C5-2F2B3EC9E9C4")> _
Public Enum enuCommandId
    ''' <summary>
    ''' None at 0 is the default. Commands run from 0 to 61 without gaps, so the next free value is
    ''' 62.
    ''' </summary>
    enuNone = 0
    enuExit = 1
    enuModeChange = 2
    enuModeChangeProgramatically = 3
    enuCloseProfile = 4
    enuOpenProfile = 5
    enuSelectProfile = 6
    enuCopyProfile = 7
    enuNewProfile = 8
    enuImportProfile = 9
    enuDataPeriods_Update = 10
    enuProfile_EditStrategy = 11
    enuViewTODOList = 12
    enuViewPatternSettings = 13
    enuContinueTODOList = 14
    enuFL_EditSymbols = 15
    enuFL_RemoveSymbols = 16
    enuFL_DeleteData = 17
    enuMDI_ViewDataSettings = 18
    enuMDI_ViewBrokerageSettings = 19
    enuMenuReloadData = 20
    enuReloadAllData = 21
    enuSymbolReloadData = 22
    enuViewOptionChain = 23
    enuUpdateAllSessions = 24
    enuSymbolUpdateAllSessions = 25
    enuFL_ConfigureFL = 26
    enuUpdatePortfolio = 27
    enuTrainNeuralNetwork = 28
    enuFLResort = 29
    enuRunPortfolioSimulation = 30
    enuCallFreeKeepGetReferences = 31
    enuFL_SetQuickChart = 32
    enuMDI_PrintReports = 33
    enuCalculateGroupStatistics = 34
    enuSaveMapAs = 35
    enuTimeframesToVote = 36
    enuOpenMap = 37
    enuNewMap = 38
    enuImportSymbols = 39
    enuConnectToDatafeed = 40
    enuDisconnectFromDatafeed = 41
    enuOpenHandle = 42
    enuCloseHandle = 43
    enuRequestData = 44
    enuInitializeRealTime = 45
    enuRolloverContracts = 46
    enuRunDSSAnalysis = 47
    enuSetQuickTradeSymbol = 48
    enuAddSymbol = 49
    enuRemoveSymbol = 50
    enuGetRTObjectsForSymbols = 51
    enuUpdateServerSignals = 52
    enuStartGameModeAsInstructor = 53
    enuStartGameModeAsStudent = 54
    enuDownloadDataForSymbol = 55
    enuRemoveGroup = 56
    enuImportSymbolsFromOmniScan = 57
    enuEditEliteTraderSettings = 58
    enuRunDynamicScansAnalysis = 59
    enuSendEmailAlert = 60
    enuCalcATMColumns = 61
End Enum

<Guid("B05433F4-4C38-4D7E-9856-5FF4F55A9F0B")> _
Public Enum enuLockType
    ''' <summary>
    ''' Only Current is set explicitly, to 0, and the rest follow it from 1 (Sector) to 5 (Symbol).
    ''' </summary>
    enuLockSymbolCurrent = 0
    enuLockSymbolSector
    enuLockSymbolGroup
    enuLockSymbolSubGroup
    enuLockSymbolIndex
    enuLockSymbolSymbol
End Enum

<Guid("E4464D7C-AFD9-49FE-9177-60EB2E8CA3F2")> _
Public Enum enuImportType
    ''' <summary>
    ''' Invalid is -1 and Excel is 0, and the following members count up: MDB is 1 and Text is 2.
    ''' NUMBER_IMPORT_TYPES is therefore 3, the count of real types and the exclusive upper bound of
    ''' 0..2.
    ''' </summary>
    enuImportInvalid = -1
    enuImportTypeExcel = 0
    enuImportTypeMDB
    enuImportTypeText
    NUMBER_IMPORT_TYPES
End Enum

<Guid("D7DA46D9-E09B-449A-9229-588440F38DBF")> _
Public Enum enuDataChangedType
    ''' <summary>
    ''' Values run from 1 to 5, with no member at 0.
    ''' </summary>
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged = 2
    enuRTData_ReduceBarsPC = 3
    enuRTData_StatusChanged = 4
    enuRTData_StatusChangedPC = 5
End Enum

<Guid("B9BBACFC-8237-42BA-AFC9-6E702BB86F51")> _
Public Enum enuErrorCode
    'IMPORTANT
    'DO NOT CHANGE THESE VALUES.
    'See enuErrorCodes in QSubs.tlb
    'Also note that errors that have a negative value MUST DO SO..
    'errors do stop processing, while warnings do not.
    enuSuccess = 0
    ''' <summary>
    ''' Success at 0 is the only non-negative member. Errors occupy -1 to -42, and per the header
    ''' they stop processing.
    ''' </summary>
    enuErrorServerBusy = -1
    enuErrorTooManyConnections = -2
    enuErrorAlreadyConnected = -3
    enuErrorWrongUserName = -4
    enuErrorWrongPassword = -5
    enuErrorWrongUserNamePassword = -6
    enuErrorClosedByAdmin = -7
    enuErrorServerNotAvailable = -8
    enuErrorNotEntitled = -9
    enuErrorAddressChange = -10
    enuErrorNotEndOfDay = -11
    enuErrorNotConnected = -12
    enuErrorMemoryAlloc = -13
    enuErrorNotSupported = -14
    enuErrorNotInitialized = -15
    enuErrorInvalidParam = -16
    enuErrorInvalidHostAddress = -17
    enuErrorConnRefused = -18
    enuErrorWinsock = -19
    enuErrorProxy = -20
    enuErrorServerClosed = -21
    enuErrorTooManySymbols = -22
    enuErrorInvalidSymbol = -23
    enuErrorConnectTimeout = -24
    enuErrorLoginCancelledByUser = -25
    enuErrorInvalidProgID = -26
    enuErrorUnknown = -27
    enuErrorAccountViolation = -28
    enuErrorBadResponse = -29
    enuErrorBadData = -30
    enuErrorFatal = -31
    enuErrorComponentNotRegistered = -32
    enuErrorPasswordLockedTooManyLoginFailures = -33
    enuErrorPasswordExpired = -34
    enuErrorAccessDenied = -35
    enuErrorAPINotInstalled = -36
    enuErrorAPIInstallationCorrupted = -37
    enuErrorAPIIncorrectVersion = -38
    enuErrorUserWorkOffline = -39
    enuErrorAPIInstallationEnforced = -40
    enuErrorProgramaticDisconnect = -41
    enuErrorBadProductId = -42

    'warnings
    enuErrorSlaveRetryingConnection = -43
    ''' <summary>
    ''' The codes from -43 downward are grouped as warnings, which per the header do not stop
    ''' processing.
    ''' </summary>
    enuErrorDisconnectedFromStreamingServer = -44
    enuErrorDisconnectedFromHistoryServer = -45

    enuErrorStreamingServerConnection = -46
    enuErrorHistoryServerConnection = -47
    enuErrorStreamingServerCRC = -48
    enuErrorHistoryServerCRC = -49
    enuErrorStreamingServerDropPacket = -50
    enuErrorHistoryServerDropPacket = -51
    enuErrorStreamingServerDataLen = -52
    enuErrorHistoryServerDataLen = -53
    enuErrorStreamingServerDropRequestOut = -54
    enuErrorHistoryServerDropRequestOut = -55
    enuErrorStreamingServerDropRequestIn = -56
    enuErrorHistoryServerDropRequestIn = -57
    enuErrorStreamingServerSlaveRetryConnection = -58
    enuErrorHistoryServerSlaveRetryConnection = -59
    enuErrorStreamingServerServerFull = -60
    ''' <summary>
    ''' After ServerFull at -60 the numbering resumes at -70, so -61 to -69 are unnamed. A lookup or
    ''' range check over these codes cannot assume every integer in the range is defined.
    ''' </summary>
    enuErrorHistoryServerServerFull = -70
    enuErrorStreamingServerStackFull = -71
    enuErrorHistoryServerStackFull = -72
    enuErrorStreamingServerUnknown = -73
    enuErrorHistoryServerUnknown = -74

    ''' <summary>
    ''' At -75 this is the lowest value, so every member lies within -75..0.
    ''' </summary>
    enuErrorSetServerInsterestTimeout = -75

    'DO NOT CHANGE THESE VALUES.
    'See enuErrorCodes in QSubs.tlb
    'Also note that errors that have a negative value MUST DO SO..
    'errors do stop processing, while warnings do not.
End Enum
