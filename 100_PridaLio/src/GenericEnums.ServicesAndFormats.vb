' Declares enumerations shared across the program: alert delivery and formats, service states,
' signal and drawing properties, downloads, orders, brokerage and portfolio fields, and strategy
' views. Most members take implicit values, the first 0 and each next one more than the one
' before. Inserting or reordering members therefore changes the numbers held by any code or stored
' data that use them. Several names recur in different enums with different values, and only the
' enum name qualifying a member tells them apart.
Imports System.Runtime.InteropServices

''' <summary>
''' Options Enumeration
''' </summary>
Public Enum enuOptions
    ''' <summary>
    ''' Values run from 0 to 6, so enuOptionExecutionCharge is 6.
    ''' </summary>
    enuOptionPatternAdvisor = 0
    enuOptionStrategyAdvisor
    enuOptionSpreadAdvisor
    enuOptionDTAdvisor
    enuOptionMovingAverage
    enuOptionSingleMovingAverage
    enuOptionExecutionCharge
End Enum

''' <summary>
''' Alert Analysis delivery types
''' </summary>
Public Enum enuService_Alert
    enuEmail = 0
    enuInternet
    enuPrint
End Enum

''' <summary>
''' Alert Format type
''' </summary>
Public Enum enuService_AlertFormat
    enuService_AlertSubscription = 0
    enuService_AlertFormat_TXT
    enuService_AlertFormat_HTM
    enuService_AlertFormat_RTF
    enuService_AlertFormat_MediaStation
End Enum

''' <summary>
''' Service states enumerator (bitwise enumeration)
''' </summary>
Public Enum enuService_State As UInteger
    ''' <summary>
    ''' Values are single bits (1, 2, 8), so states can be joined with Or and tested with And; for
    ''' example, Expired Or Disabled gives 3.
    ''' </summary>
    enuService_State_None = 0
    enuService_State_Expired = 1
    enuService_State_Disabled = 2
    enuService_State_Enabled = 8
End Enum

''' <summary>
''' Symbol Detail lookup type
''' </summary>
Public Enum enuSymbolDetailLookupMethod
    enuUseLookupList
    enuUseWebMethod
End Enum

''' <summary>
''' Date format type
''' </summary>
Public Enum enuDateFormatPrecision
    enuDateFormatByYear
    enuDateFormatByMonth
    enuDateFormatByDay
End Enum

''' <summary>
''' rectangle fill type
''' </summary>
Public Enum enuPCDRectangleFill
    enuFill
    enuOutlineOnly
End Enum

''' <summary>
''' Generics Property Array property names
''' </summary>
Public Enum enuSignalProp As Short
    ''' <summary>
    ''' The members number the properties of a signal, from enuSigProp_SigType at 0 to
    ''' enuSigProp_Description at 9. The Short base type keeps the values within 16 bits.
    ''' </summary>
    enuSigProp_SigType
    enuSigProp_Name
    enuSigProp_Date
    enuSigProp_Price
    enuSigProp_Side
    enuSigProp_Stop
    enuSigProp_IntrnlID
    enuSigProp_Active
    enuSigProp_Alert
    enuSigProp_Description
End Enum

''' <summary>
''' Values are given explicitly as 0, 1, 2 and 4, with no member at 3, so a value cannot be taken as
''' the count of the members before it.
''' </summary>
Public Enum enuPeriodicityCycle
    enuCycle_FewMonth = 0
    enuCycle_SixMonth = 1
    enuCycle_FewYear = 2
    enuCycle_AutoSelect = 4
End Enum

Public Enum enuSMDType
    enuSMD_Symbols
    enuSMD_Sectors
End Enum

Public Enum enuAutoSelectValue As UInteger
    enuBiweekly
    enuWeekly
    enuMonthly
    enuQuarterly
End Enum

''' <summary>
''' Market Analysis INDYVote symbol scan
''' </summary>
Public Enum enuTradeType
    enuINDYVoteLongs
    enuINDYVoteShorts
End Enum

''' <summary>
''' Strategy timer events frequency
''' </summary>
Public Enum enuStrategyTimerPeriodicity
    enuStrategyTimerDaily
    enuStrategyTimerWeekly
    enuStrategyTimerMonthly
End Enum

Public Enum enuSignificantEvents
    enuNone
    enuIndyVoteFlip
    enuNewOptimalSymbol
    enuNewOptimalStrategy
    enuIndyVoteLongSpike
    enuIndyVoteShortSpike
End Enum

Public Enum enuResistanceLineStyle
    enuTemplate
    enuBasic
    enuTrend
End Enum

Public Enum enuDateFocus
    enuDateFrom
    enuDateTo
End Enum

''' <summary>
''' enuDownloadedSuccess is 0, the value a variable of this type holds before anything is assigned
''' to it.
''' </summary>
Public Enum enuDownloadResult
    enuDownloadedSuccess
    enuResumeDownload
    enuDownloadedError
    enuDownloadedCanceled
End Enum

Public Enum enuHTTPServerType
    enuServerTypeNone
    enuServerTypeYahoo
    enuServerTypeBloomberg
    enuServerTypeInvestors
End Enum

Public Enum enuHistoricalQuotesDataType
    enuDaily
    enuWeekly
    enuMonthly
End Enum

Public Enum enuVolumeChartColor
    enuNoHighlight
    enuCurrentSessionVolume
    enuAverageSessionVolume
End Enum

''' <summary>
''' Implicit values from 0 make enuParLinePropPrice1 7, enuParLinePropPriceR1 11 and enuGraphBand
''' 18. The four dates, the four prices and the four R prices each form a run of consecutive values.
''' </summary>
Public Enum enuParallelProp As Short
    enuParLinePropStyle
    enuParLinePropWith
    enuParLinePropColor
    enuParLinePropDate1
    enuParLinePropDate2
    enuParLinePropDate3
    enuParLinePropDate4
    enuParLinePropPrice1
    enuParLinePropPrice2
    enuParLinePropPrice3
    enuParLinePropPrice4
    enuParLinePropPriceR1
    enuParLinePropPriceR2
    enuParLinePropPriceR3
    enuParLinePropPriceR4
    enuParLinePropTag
    enuParLinePropAlert
    enuParLinePropAlertEnabled
    enuGraphBand
End Enum

''' <summary>
''' With fewer members, the same role gets a different number: enuBELinePropTag is 7 here but 15 in
''' enuParallelProp.
''' </summary>
Public Enum enuBreakEvenProp As Short
    enuBELinePropStyle
    enuBELinePropWith
    enuBELinePropColor
    enuBELinePropDate1
    enuBELinePropDate2
    enuBELinePropPrice1
    enuBELinePropPriceR1
    enuBELinePropTag
    enuBELinePropAlert
    enuBELinePropAlertEnabled
End Enum

Public Enum enuOrderTradeActionReq
    enuOrderTradeActionTransmit
    enuOrderTradeActionPreview
    enuOrderTradeActionSimulate
    enuOrderTradeActionWhatIf
End Enum

Public Enum enuOrderTradeActionResp
    enuOrderTradeActionResultPlaced
    enuOrderTradeActionResultPreview
    enuOrderTradeActionResultSimulated
    enuOrderTradeActionResultInvalidOrder
    enuOrderTradeActionResultWhatIf
End Enum

Public Enum enuOrderCapabilities
    enuOrderCapability_LimitOrder
    enuOrderCapability_StopLimit
    enuOrderCapability_StopMarket
    enuOrderCapability_Trail
    enuOrderCapability_TrailLimit
End Enum

Public Enum enuOrderQuantityMode
    ''' <summary>
    ''' Unknown is 0, the value a field of this type holds before it is set.
    ''' </summary>
    enuOrderQuantityMode_Unknown = 0
    enuOrderQuantityMode_Dollars = 1
    enuOrderQuantityMode_Shares = 2
End Enum

Public Enum enuLongShort
    enuLong
    enuShort
End Enum

''' <summary>
''' Brokerage account Selection method
''' </summary>
Public Enum enuPortfolioCapitalUpdateMode
    enuNoUpdate
    enuDaily
    enuMonthly
    enuAtTrade
End Enum

Public Enum enuOrderSelectionCriteria
    enuAll
    enuPending
    enuInactive
End Enum

Public Enum enuRTLoadSaveOption
    enuLoadRTProfile
    enuSaveRTProfileALL
    enuSaveRTProfileIntraday
    enuSaveRTProfileEOD
End Enum

Public Enum enuBrokerAuthenticationResult
    enuBrokerAccountError
    enuBrokerPasswordError
End Enum

''' <summary>
''' enuFirstAccountField (0) and enuLastAccountField (8) bracket the account fields numbered 1 to 7.
''' The same names take other values in enuPortfolioSummaryFields, where enuAccountCash is 5 rather
''' than 4 and the last marker is 10. A value of one enum therefore cannot stand for the other.
''' </summary>
Public Enum enuPortfolioAccountFields
    enuFirstAccountField
    enuAccountState
    enuAccountBuyingPower
    enuAccountCash
    enuAccountCashAvailable
    enuAccountEquity
    enuAccountEquityAvailable
    enuAccountMoneyMarketFund
    enuLastAccountField
End Enum

Public Enum enuPortfolioSummaryFields
    enuFirstAccountField
    enuAccountState
    enuAccountBuyingPower
    enuAccountBuyingPowerUsed
    enuAccountCash
    enuAccountCashAvailable
    enuAccountEquity
    enuAccountEquityAvailable
    enuAccountRealizedPL
    enuAccountUnRealizedPL
    enuLastAccountField
End Enum

Public Enum enuAccountStatus
    enuStatus_Unknown
    enuStatusError
    enuStatusWARN
    enuStatusOK
End Enum

Public Enum enuDataProvider
    enuDP_Any       ' Let Profile handle this
    enuDP_Internal  ' Use the assigned Module
    enuDP_Broker    ' Use the BrokerGeneric Module
    enuDP_Trade     ' Use the TradeGeneric Module
End Enum

Public Enum enuScheduleDCostBasisMethod
    enuMineLix      ' Use intitial rules
    enuInvestopedia     ' Use Investopedia method
End Enum

Public Enum enuBrokerOrderManagementOptions
    enuStandardBuySell
    enuStandardMarginBuySell
    enuBuySell
    enuShortLong
End Enum

Public Enum enuPortfolioEquityRecordTypes
    enuPositionEquity
    enuCashEquity
    enuTotalEquity
End Enum

''' <summary>
''' enuAll is 5 here, but 0 in enuOrderSelectionCriteria and 1 in enuTrainingDataOption.
''' </summary>
Public Enum enuMarketAdvisorPeriod
    enuOneWeek
    enuOneMonth
    enuThreeMonths
    enuSixMonths
    enuOneYear
    enuAll
    enuCustom
End Enum

Public Enum enuMarketAdvisorSeries
    enuLine
    enuScatter
    enuArea
    enuBar
End Enum

Public Enum enuTrainingDataOption
    enuLatest
    enuAll
End Enum

Public Enum enuSignalTrendAnnotationSide As UInteger
    Up = 1
    Down = 0
    None
End Enum

Public Enum enuSignalTrendAnnotationEndPt As UInteger
    enuStartPoint
    enuEndPoint
End Enum

Public Enum enuSignalTrendCommandAction As UInteger
    Add
    Remove
    RemoveAll
End Enum

Public Enum enuSignalTrendUpdatePartition As UInteger
    enuIsNone
    enuSelectionChanged
    enuSystemPlotChanged
    enuIsValid
    enuRefresh
    enuDeactivate
End Enum

''' <summary>
''' enuAllEventTypes, at 7, follows the seven event types numbered 0 to 6.
''' </summary>
Public Enum enuHotEventFilterByEventType As UInteger
    enuPrice
    enuLong
    enuLongExit
    enuShort
    enuShortExit
    enuTradeLong
    enuTradeShort
    enuAllEventTypes
End Enum

''' <summary>
''' Long and Short are Visual Basic keywords, so the brackets let them serve as member names; code
''' refers to them as enuHotEventFilterByTrends.Long and enuHotEventFilterByTrends.Short.
''' </summary>
Public Enum enuHotEventFilterByTrends As UInteger
    Allf
    [Long]
    [Short]
End Enum

Public Enum enuAddSignalTrendFindStrength As UInteger
    None
    All
End Enum

Public Enum enuWorkingStrategyListMode As UInteger
    NotFound
    Found
    Both
End Enum

Public Enum enuPeriodRestriction As UInteger
    All
    Daily
    Weekly
    Monthly
End Enum

Public Enum enuSignalTrendsDates As UInteger
    StartSignal
    EndSignal
End Enum

Public Enum enuReturnCriteria As UInteger
    BackTest
    RealTime
End Enum

Public Enum enuMode_MeasurementsTool_StrategyDDL As UInteger
    Filtered
    AddSignalTrend
End Enum

Public Enum enuHotStrategies_View
    Map
    List
End Enum
