' Declares enumerations used across the program, each with explicit numbers that callers store and
' compare; no code runs here. Several enums give two names one number, some leave gaps, and a few
' use distinct bits that Or can combine. Enums declared without Public default to Friend and are
' visible only within this assembly.
Imports System.Runtime.InteropServices

Public Enum enuHistoricalDataTitleInflationMethod
    enuTiIMNone = 0
    enuTiIMNotAvailable = 1
    enuTiIM10Years = 2
    enuTiIMCurrent = 3
End Enum

''' <summary>
''' Numbers differ from enuHistoricalDataTitleInflationMethod for like names: 10 Years is 3 here but
''' 2 there, and Current is 4 here but 3 there. A value of one enum cast to the other therefore
''' names a different method.
''' </summary>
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

Public Enum enuDates
    enuAbsolute = 1
    enuRelative = 2
End Enum

''' <summary>
''' Values 0, 2 and 8 are separate bits, so SpaceRelative Or LogVertical gives 10. With no Flags
''' attribute, 10 is not a named member and prints as a number.
''' </summary>
Public Enum enuDisplayMode
    enuNormal = 0
    enuSpaceRelative = 2
    enuLogVertical = 8
End Enum

''' <summary>
''' Numbered as enuBackAdjustmentMethod: Default 0, Additive 1, Multiplicative 2.
''' </summary>
Public Enum enuDivAdjustmentMethod
    enuDAMDefault = 0
    enuDAMAdditive = 1
    enuDAMMultiplicative = 2
End Enum

''' <summary>
''' Names pair up on one number: Rank and MarketFilter are 1, System and DynamicTrend are 2, and
''' Measurement and AlertFilter are 4. Only Stop at 3 and BoolUserFunc at 5 stand alone, so code
''' that reads the number cannot tell paired names apart.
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
    enuInvalid = 4
End Enum

Public Enum enuName
    enuNameFull = 1
    enuNameAlternate = 2
End Enum

''' <summary>
''' Without a Public modifier this enum is Friend. AllOpts and ValidOnlyFirst both equal 3, which is
''' also Call 1 Or Put 2.
''' </summary>
Enum enuOption
    enuOptCallCode = 1
    enuOptPutCode = 2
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
''' Numbers group by tens: 10 is the source, 20 the symbol, 30 to 38 period settings, and 40 to 51
''' price, size, ask and bid fields. Value 0 marks an invalid field.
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
    SELECT_ALL = -1
End Enum

Public Enum enuSeriesType
    enuSeriesTypePrice = 0
    enuSeriesTypeExpression = 2
End Enum

''' <summary>
''' Nine values cover each pairing of Start, Wide and End, the first name counting by threes. With
''' Start 1, Wide 2 and End 3, the value is 3 × (first − 1) + second, so WideEnd is 3 × 1 + 3 = 6.
''' </summary>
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

''' <summary>
''' Open to Close run 1 to 4 here but 0 to 3 in enuSymbolDataField, so the same field has different
''' numbers in the two enums. Value 6 is unnamed.
''' </summary>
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
''' The values are powers of two, so options combine with Or: DropHyphens Or ConvertSpaces gives 5.
''' </summary>
Public Enum enuStringValueOptions
    enuStringValueOptionsNone = 0
    enuStringValueOptionsDropHyphens = 1
    enuStringValueOptionsDropSlashes = 2
    enuStringValueOptionsConvertSpaces = 4
End Enum
