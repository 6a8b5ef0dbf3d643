Imports System.Runtime.InteropServices

Public Enum enuHistoricalDataTitleInflationMethod
    enuTiIMNone = 0
    enuTiIMNotAvailable = 1
    enuTiIM10Years = 2
    enuTiIMCurrent = 3
End Enum


Public Enum enuRefDataTitleInflationMethod
    enuRtIMSourceNominal = 0
    enuRtIMTargetNominal = 1
    enuRtIMTargetNotAvailable = 2
    enuRtIMTarget10Years = 3
    enuRtIMTargetCurrent = 4
End Enum

Public Enum enuBackAdjustmentMethod
    enuBAMDefault = 0
    enuBAMAdditive = 1
    enuBAMMultiplicative = 2
End Enum

Public Enum enuCategoryDataTitleInflationMethod
    enuCIMCollectionNominal = 0
    enuCIMDBAdviceNotApplicable = 1
    enuCIMCurrent = 2
    enuCIMCollectionNotAvailable = 3
End Enum

Public Enum enuCrossType
    enuCrossNone = 0
    enuCrossAuto = 1
    enuCrossAbove = 2
    enuCrossBelow = 3
End Enum

Public Enum enuDataModelQuery
    enuDMQNone = 0
    enuDMQOnlyAggTypes = 1
    enuDMQOnlyValTypes = 2
    enuDMQBoth = 3
End Enum

''' <summary>
''' No member is 0, so a default-initialized variable holds a value that matches no name.
''' </summary>
Public Enum enuDates
    enuAbsolute = 1
    enuRelative = 2
End Enum

Public Enum enuDisplayMode
    enuNormal = 0
    enuSpaceRelative = 2
    enuLogVertical = 8
End Enum

Public Enum enuDivAdjustmentMethod
    enuDAMDefault = 0
    enuDAMAdditive = 1
    enuDAMMultiplicative = 2
End Enum

''' <summary>
''' Several names share a value (1, 2 and 4), so a stored number can't tell a rank script from a
''' market filter. ToString returns only one of the two names, and Select Case branches on the
''' number alone.
''' </summary>
Public Enum enuDSSScriptType
    enuDSSSRank = 1
    enuDSSSMarketFilter = 1
    enuDSSSystem = 2
    enuDSSSDynamicTrend = 2
    enuDSSSStop = 3
    enuDSSSMeasurement = 4
    enuDSSSAlertFilter = 4
    enuDSSSBoolUserFunc = 5
End Enum

Public Enum enuEquityCorpAction
    enuSplit = 1
    enuCashDiv = 4
    enuStockDiv = 5
    enuBuyBack = 6
    ''' <summary>
    ''' Same value as enuRightsCode.enuRightsCodeRightsIssue, so a code taken from either enum
    ''' compares equal.
    ''' </summary>
    enuRightsIssue = 7
    enuWarrantsIssue = 8
    enuPostSplit = 24
End Enum


Public Enum enuEquityDebtType
    enuEquityDebtTypeEquity = 0
    enuEquityDebtTypeCorporate = 1
    enuEquityDebtTypeTreasury = 2
    enuEquityDebtTypeGovernment = 3
End Enum


Public Enum enuEquityTerm
    enuEquityTerm1Year = 0
    enuEquityTerm3Year = 1
End Enum

Public Enum enuExchangeType
    enuSimple = 0
    enuBasketUneven = 1
    enuStrip = 2
    enuBasketEven = 3
    ''' <summary>
    ''' enuInvalid is 4, not 0, so a default-initialized variable reads as enuSimple rather than
    ''' invalid.
    ''' </summary>
    enuInvalid = 4
End Enum

Public Enum enuName
    enuNameFull = 1
    enuNameAlternate = 2
End Enum

Enum enuOption
    enuOptCallCode = 1
    enuOptPutCode = 2
    ''' <summary>
    ''' enuAllOpts 3 is call 1 Or put 2. enuOptValidOnlyFirst shares 3, so once stored the two can't
    ''' be told apart.
    ''' </summary>
    enuAllOpts = 3
    enuOptValidOnlyFirst = 3
End Enum

Public Enum enuOrderTypes
    enuAtMarket = 0
    enuAtLimit = 1
    enuTrailingStop = 2
End Enum

Public Enum enuPeriodicityProperty
    enuPeriodicityDateCurrency = 1
    enuPeriodicityLast = 2
    enuPeriodicityDate = 3
    enuPeriodicityAnchorDate = 4
    enuPeriodicityChartStartDate = 5
    enuPeriodicityChartEndDate = 6
    enuPeriodicityChartStartTime = 7
    enuPeriodicityChartEndTime = 8
    enuPeriodicityClosestPeriodEndTime = 9
End Enum

Public Enum enuPeriodOptionStrategyMethod
    enuPeriodicityOptionStrategyAuto = 0
    enuPeriodicityOptionStrategyNear = 1
    enuPeriodicityOptionStrategyFar = 2
End Enum


Enum enuPosition
    enuPosFromBottom = 1
    enuPosFromRight = 2
End Enum

Public Enum enuPrecision
    enuPriceAccuratePrecision = 1
End Enum

Public Enum enuPriceFormat
    enuPriceFormatDefault = 0
    enuPriceFormatAsFloat = 1
End Enum

Public Enum enuPriceScale
    enuPriceScaleLin = 1
    enuPriceScaleLog = 2
End Enum

''' <summary>
''' Codes are grouped by tens: 10 and 20 for source and symbol, the 30s for period settings, and 40
''' to 51 for price fields. 0 marks no valid field.
''' </summary>
Public Enum enuPriceTemplateField
    enuPriceTemplateInvalidValue = 0

    enuPriceTemplateDataSource = 10
    enuPriceTemplateSymbol = 20

    enuPriceTemplatePeriod = 30
    enuPriceTemplateRealTime = 31
    enuPriceTemplateCompression = 32
    enuPriceTemplateMultiplier = 33
    enuPriceTemplateDividend = 34
    enuPriceTemplateLimit = 35
    enuPriceTemplateUseRawData = 36
    enuPriceTemplateDependencyPeriod = 37
    enuPriceTemplateOptionStrategyMethod = 38

    enuPriceTemplateOpen = 40
    enuPriceTemplateHigh = 41
    enuPriceTemplateLow = 42
    enuPriceTemplateClose = 43
    enuPriceTemplateVolume = 44
    enuPriceTemplateOpenInterest = 45
    enuPriceTemplatePrice = 46
    enuPriceTemplateSize = 47
    enuPriceTemplateAsk = 48
    enuPriceTemplateAskSize = 49
    enuPriceTemplateBid = 50
    enuPriceTemplateBidSize = 51
End Enum

Public Enum enuPrimitiveType
    enuValues = 1
    enuDates = 2
    enuActions = 3
End Enum

Public Enum enuQuoteRuleType
    enuMid = 1
    enuBid = 2
    enuAsk = 3
End Enum

Public Enum enuRealTimeDayPermission
    enuRealTimeDayPermissionAuto = 0
    enuRealTimeDayPermissionManual = 1
    enuRealTimeDayPermissionCash = 2
End Enum

Public Enum enuRecalcAfterEditing
    enuRecalcAllAssignedAfterEditing = 0
    enuRecalcAllAssignedToSystem = 2
End Enum

Public Enum enuRefDataTitleLongNameType
    enuRtLngNSubType = 0
    enuRtLngNSCategory = 1
    enuRtLngNSHistorical = 2
End Enum

Public Enum enuRefDataTitleSpecificDateSource
    enuRtSDSSpotDateAsOf = 1
    enuRtSDSReferenceDateAsOf = 2
    enuRtSDSSpotDatePit = 3
    enuRtSDSReferenceDatePit = 4
End Enum

Public Enum enuRightsCode
    enuRightsCodeRightsIssue = 7
End Enum

Public Enum enuSectionType
    enuSectionTypeMain = 0
    enuSectionTypeInfo = 1
End Enum

Public Enum enuSelection
    ''' <summary>
    ''' -1 can't clash with a zero-based index.
    ''' </summary>
    SELECT_ALL = -1
End Enum

Public Enum enuSeriesType
    enuSeriesTypePrice = 0
    enuSeriesTypeExpression = 2
End Enum

Public Enum enuSettlementDateValidity
    enuSDVStartStart = 1
    enuSDVStartWide = 2
    enuSDVStartEnd = 3
    enuSDVWideStart = 4
    enuSDVWideWide = 5
    enuSDVWideEnd = 6
    enuSDVEndStart = 7
    enuSDVEndWide = 8
    enuSDVEndEnd = 9
End Enum


Enum enuSide
    enuSideOpen = 1
    enuSideClose = 2
End Enum

Public Enum enuSourceFieldName
    enuSourceFieldNull = 0
    enuSourceFieldOpen = 1
    enuSourceFieldHigh = 2
    enuSourceFieldLow = 3
    enuSourceFieldClose = 4
    enuSourceFieldVolume = 5
    enuSourceFieldTotalValue = 7
    enuSourceFieldTickVolume = 8
    enuSourceFieldAdjustmentFactor = 9
    enuSourceFieldOpenInterest = 10
    enuSourceFieldCumOpenInterest = 11
End Enum

Public Enum enuStopPriceType
    enuStopPriceTypeNear = 0
    enuStopPriceTypeLast = 1
    enuStopPriceTypeTheoretical = 2
End Enum

Public Enum enuStrategyType
    enuStrategyTypeBasic = 1
    enuStrategyTypeAdvanced1 = 2
    enuStrategyTypeAdvanced2 = 3
End Enum


''' <summary>
''' Bit values that combine with Or: 3 drops both hyphens and slashes. Without a Flags attribute,
''' ToString of 3 gives "3", not the names.
''' </summary>
Public Enum enuStringValueOptions
    enuStringValueOptionsNone = 0
    enuStringValueOptionsDropHyphens = 1
    enuStringValueOptionsDropSlashes = 2
    enuStringValueOptionsConvertSpaces = 4
End Enum

''' <summary>
''' Values equal the Win32 DrawText DT_ format flags and combine with Or. enuTextFormatRightBottom
''' 10 is Right 2 Or Bottom 8, and Center 5 is HCenter 1 Or VCenter 4.
''' </summary>
<Guid("5C74ED22-877C-4DC1-ACF5-E6201FF809CF")> _
Public Enum enuTextFormat
    ''' <summary>
    ''' Left and top are the zero value, so they mean the absence of the right, center and bottom
    ''' bits. Testing (x And enuTextFormatLeft) always gives 0.
    ''' </summary>
    enuTextFormatLeftTop = 0
    enuTextFormatLeftBottom = 8
    enuTextFormatLeft = 0 'intentional duplicate
    enuTextFormatTop = 0 'intentional duplicate
    enuTextFormatRightTop = 2
    enuTextFormatRightBottom = 10
    enuTextFormatRight = 2 'intentional duplicate
    enuTextFormatBottom = 8 'intentional duplicate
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
''' As with the other Guid attributes, changing this identifier changes the type as COM clients see
''' it.
''' </summary>
<Guid("80DE0DA2-CD16-4F07-9413-B3D8865AD1BD")> _
Public Enum enuTimeframeMethod
    enuDynamic = 1
    enuPrevBar = 2
End Enum

<Guid("062DDD85-90F9-43B3-B3F4-2225C7E8BB14")> _
Public Enum enuTrackType
    enuTrackTypeVote = 0
    enuTrackTypeSystem = 1
    enuTrackTypeFilter = 2
End Enum

<Guid("A7D1E962-39B8-41F8-B6B2-ED0213351CA9")> _
Public Enum enuTradeTypes
    ''' <summary>
    ''' enuBoth 3 is enuShorts 1 Or enuLongs 2.
    ''' </summary>
    enuShorts = 1
    enuLongs = 2
    enuBoth = 3
End Enum

<Guid("1A3D6993-D626-429B-9026-3504B99EB4D8")> _
Public Enum enuTradingSession
    ''' <summary>
    ''' Zero is enuInvalid, so an unassigned variable of this type reads as invalid.
    ''' </summary>
    enuInvalid = 0
    enuRTH = 1
    enuPreMarket = 2
    enuPostMarket = 3
End Enum

''' <summary>
''' Only the first member has an explicit value, and the rest count up from it. So enuLinePropWidth
''' is 101 and enuInRange is 111. Inserting a member shifts every later value.
''' </summary>
<Guid("04BB6D1F-32A3-4F8E-9B95-CFF35AB6C619")> _
Public Enum enuTrendlineProp As Short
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

<Guid("D8DA882A-B38D-43A4-9967-A3642E4C1664")> _
Public Enum enuUnitType
    enuUnitPrice = 1
    enuUnitReturn = 2
End Enum

<Guid("00DE95E2-610B-45CB-AAA4-ED5200A3F515")> _
Public Enum enuVBACompileProject
    enuCompileInvalid = 0
    enuCompileAll = 1
    enuCompileAllUserDefined = 2 'compiles all user-defined objects.  There are separate breakdowns of each of these entries
    enuCompileAllUserDefinedGlobal = 3 'compiles 1. global module and 2. Formula Globals script
    enuCompileAllLists = 4
    enuCompileAllStrategies = 5 ' shortcut for filter, system, vote, throttle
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
    enuCompileInternalIndicators = 27
    enuCompileThrottle = 28
End Enum

<Guid("DD2CF9DA-E575-48EA-BFF2-9E4A8D9A8C05")> _
Public Enum enuVotingStrategy
    enuVotingStrategyClassicOT = 0
    enuVotingStrategySystemsOnly = 1
    enuVotingStrategyARM2R2 = 2
    enuVotingStrategyARM2R3 = 3
    enuVotingStrategyARM2R4 = 4
End Enum

<Guid("14C7942A-5992-4B40-931C-D1A039C2018A")> _
Public Enum enuZOrder
    enuZOrderBack = 0
    enuZOrderMiddle = 1
    enuZOrderFront = 2
    enuZOrderFrontFront = 3
End Enum

'===========================================================================================================================
' Following enums are obsolete, but retained for backwards compatability in HTML calls to Windows Script.

<Guid("47DC0A6B-6B6C-424B-B5D8-4DBEDC42244C")> _
Public Enum enumNotifyPriority ' OT4.0 Obsolete
    enuLowest = 0
    enuMedium = 1
    enuHighest2 = 2
    enuHighest1 = 3
End Enum

<Guid("B55053BD-1E42-4919-A0E4-11FC05CC92E6")> _
Public Enum enumRunType ' OT4.0 Obsolete
    enuPartialRun = 1
    enuFullRun = 2
End Enum

<Guid("8734ECDE-F013-4BE0-8DF4-6738DBFE46C0")> _
Public Enum enumShutdownMethod ' OT4.0 Obsolete
    enuFileExit = 0
    enuExitOT = 1
    enuUnload = 2
    enuEnd = 3
    enuExitProcess = 4
    enuWMCLOSE = 5
End Enum

<Guid("214CB5DE-0927-4151-94FE-CE2F8206EB11")> _
Public Enum enumVBAScriptType ' OT4.0 Obsolete in favor of enuScriptTypeID
    enuInvalid = 0
    enuIndicator = 1
    ''' <summary>
    ''' enuStartEnum and enuEndEnum share their values with enuIndicator and enuThrottle and bound
    ''' the script types 1 to 30. enuAny 31 lies outside that range. A new type past 30 needs
    ''' enuEndEnum and enuAny moved up.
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
    enuInternalIndicator = 26
    enuNamedFormulaMarketState = 27
    enuNamedFormulaTradeFiltering = 28
    enuNamedFormulaTradeRanking = 29
    enuThrottle = 30
    enuEndEnum = 30
    enuAny = 31

End Enum
