' Defines the COM-visible enumerations the library shares: chart types, color schemes, analysis
' modes, quote fields, drawing tools, account and broker values, calculation choices and
' application command ids. Each enum carries a fixed Guid, so its COM identity stays the same from
' build to build. A member without an explicit value takes the previous value plus one, and the
' first member starts at 0. Inserting or reordering such members therefore renumbers every later
' member and breaks any number already stored or passed across COM. Enums that start at 1 have no
' member for 0, which is the value of an unassigned variable.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices



''' <summary>
''' Bar is 0, so an uninitialized chart type reads as bar; Auto is 3.
''' </summary>
<Guid("41DADD23-024A-4355-BB64-B38DD9AF9F20")> Public Enum enuChartType
    enuChartTypeBar
    enuChartTypeCandle
    enuChartTypeLine
    enuChartTypeAuto
End Enum
''' <summary>
''' Numbering starts at 1, giving Normal 2, Grey 3, Reversed 4, ClasssicOT 5, BlackWhite 6 and Dark
''' 7; an unassigned value of 0 matches no scheme.
''' </summary>
<Guid("27FEA0E8-91A1-415D-8BFC-D1BE56C00CCF")> Public Enum enuChartColorScheme
    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal
    enuChartColorSchemeGrey
    enuChartColorSchemeReversed
    enuChartColorSchemeClasssicOT
    enuChartColorSchemeBlackWhite
    enuChartColorSchemeDark
    ''' <summary>
    ''' Alias for the highest value, 7, so a loop from enuChartColorSchemeCustom to
    ''' enuChartColorLast visits all seven schemes; a scheme added after Dark has to move this alias
    ''' as well.
    ''' </summary>
    enuChartColorLast = enuChartColorSchemeDark
End Enum
''' <summary>
''' Values run from 1 to 4, so the default 0 names no speed.
''' </summary>
<Guid("304A4340-8654-47CD-BEF4-03EC3143E211")> Public Enum enuChartSpeed
    enuAnalyzeEntireChart = 1 'Used for optimization and reports
    enuVoteLineOnly = 2 'Used to Paint signals
    enuCacheSignals = 3
    enuFocusListSignalOnly = 4
End Enum


''' <summary>
''' None is 0, so an unset selection reads as enuNone.
''' </summary>
<Guid("F846CF4B-F041-44BF-A5E6-7C41306DB136")> Public Enum enuAnalyzedStrategies
    enuNone
    enuAll
    enuSpecified
End Enum
''' <summary>
''' None is 0, so a default value means no training.
''' </summary>
<Guid("2962EAF2-28FE-4406-8F0D-7C2E0B7A9974")> Public Enum enuAITrain
    enuAITrainNone = 0
    enuAITrainResumeTraining
    enuAITrainFull
End Enum
''' <summary>
''' Values are set explicitly, Down 0 and Up 1, so a default direction is down.
''' </summary>
<Guid("CFBE0143-F017-4F60-9615-25D04D929477")> Public Enum enuDirection
    enuDirectionDown = 0
    enuDirectionUp = 1
End Enum
<Guid("4179ABF4-661D-438D-B8E2-9829732DB165")> Public Enum enuChartField
    ''' <summary>
    ''' None is -1, so Open is 0 and each later field counts up by one: Last is 3, BarOpen 20, Close
    ''' 32 and BarEnds 33.
    ''' </summary>
    enuChartFieldNone = -1
    enuChartFieldOpen
    enuChartFieldHigh
    enuChartFieldLow
    ''' <summary>
    ''' This is the last-price field with value 3, not the end marker; enuChartFieldLastField is the
    ''' upper bound.
    ''' </summary>
    enuChartFieldLast
    enuChartFieldPrevClose
    enuChartFieldVolume
    enuChartFieldOpenInt
    enuChartFieldNet
    enuChartFieldNetPct
    enuChartField52WeekHigh
    enuChartField52WeekLow
    enuChartFieldTradeTime
    enuChartFieldTradeSize
    enuChartFieldBidIndicator
    enuChartFieldBid
    enuChartFieldAsk
    enuChartFieldBidSize
    enuChartFieldAskSize
    enuChartFieldBidExchange
    enuChartFieldAskExchange
    enuChartFieldBarOpen
    enuChartFieldBarHigh
    enuChartFieldBarLow
    enuChartFieldBarClose
    enuChartFieldBarPrevClose
    enuChartFieldBarVolume
    enuChartFieldBarNet
    enuChartFieldBarNetPct
    enuChartFieldSymbol
    enuChartFieldCountry
    enuChartFieldExchange
    enuChartFieldType
    enuChartFieldClose
    enuChartFieldBarEnds
    ''' <summary>
    ''' Alias for BarEnds (33), so a loop from enuChartFieldOpen to this bound covers 34 fields and
    ''' skips None; a field added after BarEnds has to move this alias as well.
    ''' </summary>
    enuChartFieldLastField = enuChartFieldBarEnds
End Enum


<Guid("692A94C1-CC75-4D5F-B420-70D14F564231")> Public Enum enuAllocationMode
    ''' <summary>
    ''' Takes the implicit value 0, which fits the explicit 1 that follows.
    ''' </summary>
    enuDefineSingleSymbolAllocation
    enuDefineBuyingPower = 1
End Enum







''' <summary>
''' Pointer is 0 and the default; each later tool takes the next number, so Delete is 14 and
''' EightsAlert is 37, 38 members in all.
''' </summary>
<Guid("45DF9C0D-7C5D-4F5E-82B3-6A2A1519BEC3")> Public Enum enuDrawCommand
    enuDrawPointer
    enuDrawSupport
    enuDrawRay
    enuDrawLine
    enuDrawSegment
    enuDrawAlert
    enuDrawEights
    enuDrawFibonacciRetracement
    enuDrawRewardRisk
    enuDrawText
    enuDrawLongSignal
    enuDrawShortSignal
    enuDrawReinforcingLongSignal
    enuDrawReinforcingShortSignal
    enuDrawDelete
    enuDrawPriceMagnet
    enuDrawProp
    enuDrawPublish
    enuDrawFulcrum
    enuRegressionChannel
    enuPitchfork
    enuFibonacciArc
    enuGannFan
    enuTironeLevels
    enuDrawCycleLines
    enuDrawFibonacciExt
    enuDrawArc
    enuDrawEllipse
    enuDrawRectangle
    enuDrawParallelLines
    enuDrawVLine
    enuDrawArrow
    enuDrawTarget
    enuDrawInRange
    enuDrawOutRange
    enuDrawSineWave
    enuDrawSupResAlert
    enuDrawEightsAlert
End Enum


''' <summary>
''' Explicit codes 1 to 19 keep each account value stable; 0 names no account value.
''' </summary>
<Guid("6FA9E471-A21F-45C0-9701-077D0758567F")> Public Enum enuAccountValues
    enuAccountValuesCashBalance = 1
    enuAccountValuesAccountValue = 2
    enuAccountValuesStockValue = 3
    enuAccountValuesAvailableCash = 4
    enuAccountValuesAvailableCashwoOpenOrders = 5
    enuAccountValuesAvailableCashForWithDrawal = 6
    enuAccountValuesAvailableCashForWithDrawalwoOpenOrders = 7
    enuAccountValuesStockBuyingPower = 8
    enuAccountValuesStockBuyingPowerwoOpenOrders = 9
    enuAccountValuesStockDayTradingBuyingPower = 10
    enuAccountValuesOptionBuyingPower = 11
    enuAccountValuesOptionValue = 12
    enuAccountValuesMarginableEquity = 13
    enuAccountValuesEquityWithLoan = 14
    enuAccountValuesInitMarginReq = 15
    enuAccountValuesUnalteredInitMarginReq = 16
    enuAccountValuesMaintMarginReq = 17
    enuAccountValuesUnalteredMaintMarginReq = 18
    enuAccountValuesNetLiquidation = 19
End Enum
''' <summary>
''' Codes run from 1 to 7; 0 names no history type.
''' </summary>
<Guid("604CC0A8-6E6B-43B8-BA50-F998C49B88E6")> Public Enum enuBrokerHistory
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold = 2
    enuBrokerHistoryCashDividend = 3
    enuBrokerHistoryCredit = 4
    enuBrokerHistoryMargin = 5
    enuBrokerHistoryOrderFlowRebate = 6
    enuBrokerHistoryOther = 7
End Enum

<Guid("F2940A39-B514-4FC7-9459-A9DDFE75F5BC")> Public Enum enuCommissionReference
    enuShareContract = 1 'stock trariff
    enuTrade = 2   'options, futures or any other instrument prices as a package
End Enum
<Guid("A5A983E2-83FF-49C3-987A-DD5DDA08B379")> Public Enum enuDataChangedType
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged = 2
    enuRTData_ReduceBarsPC = 3
    enuRTData_StatusChanged = 4 'sent for RT and Info pane
    enuRTData_StatusChangedPC = 5 'sent to Porfolio Component and BrokerAccountInfo
End Enum

''' <summary>
''' Codes 1 to 12 are each set explicitly; 0 names no calculation type.
''' </summary>
<Guid("80A22415-DBD0-41AC-BB8C-83AC46A548B1")> Public Enum enuDPCalculationType
    enuDPCalculationTypeVolatility = 1
    enuDPCalculationTypeTrendLines = 2
    enuDPCalculationTypePivotPoints = 3
    enuDPCalculationTypeMedian = 4
    enuDPCalculationTypeSimpleMovAvg = 5
    enuDPCalculationTypeCOTNetLongData = 6
    enuDPCalculationTypePointAndFigure = 7
    enuDPCalculationSWLevels = 8
    enuDPCalculationEquityCurve = 9
    enuDPCalculationOptionPLCurve = 10
    enuDPCalculationWildersPivots = 11
    enuDPCalculationDynamicTarget = 12
End Enum

''' <summary>
''' The time frame is 0, so it is the default confirmation.
''' </summary>
<Guid("853607FD-7602-422B-A823-ECC215AF8C53")> Public Enum enuDPConfirmation
    enuDPConfirmationTimeFrame = 0
    enuDPConfirmationIndex = 1
    enuDPConfirmationSector = 2
    enuDPConfirmationGroup = 3
    enuDPConfirmationSubGroup = 4
End Enum

<Guid("E064E3E9-997A-4FE7-9573-376E5131E2B4")> Public Enum enuCalculationMethod
    enuCalculationMethodNet = 0
    enuCalculationMethodPercent = 1
End Enum

''' <summary>
''' No member has the value 1: HitRate is 0 and APR starts at 2, so a stored 1 maps to no name.
''' </summary>
<Guid("09EAA267-C84B-44BB-88C6-A7E5C9A4E1C6")> Public Enum enuCalculationType
    enuCalculationTypeHitRate = 0
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit = 3
    enuCalculationTypeAvgPerTrade = 4
End Enum




''' <summary>
''' Left is 0, so an unset position reads as left.
''' </summary>
<Guid("A47243C6-DDC9-4258-9433-A92912241F7A")> Public Enum enuBarPos
    enuBarPosLeft
    enuBarPosMiddle
    enuBarPosRight
End Enum

''' <summary>
''' This enuNone is 1, while the enuNone members of enuAnalyzedStrategies and enuCommandId are 0, so
''' same-named members cannot be compared across enums; 0 matches no filter.
''' </summary>
<Guid("DE9E7E3C-3FBF-43E6-A22B-C6F165158645")> Public Enum enuBadTicksFilter
    enuNone = 1
    enuDefault = 2
    enuVT7 = 3
    enuOT2008 = 4
End Enum

<Guid("29F75B7A-7EAA-4086-98EA-67D97B4C4965")> Public Enum enuBoxStyle
    enuBoxStyleNone
    enuBoxStyleSimple
    enuBoxStyleX
    enuBoxStyleBoth
End Enum

<Guid("22A69041-71D4-4BA0-8CD5-140EC47B5606")> Public Enum enuBasketType
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual = 2
End Enum


''' <summary>
''' All is 2, a value of its own rather than a combination of flags, since the enum is not marked
''' Flags and Order is 0.
''' </summary>
<Guid("982F0EFD-F474-4407-907A-2AA7F1872578")> Public Enum enuBrokerService
    enuBrokerServiceOrder
    enuBrokerServicePrices
    enuBrokerServiceAll
End Enum

<Guid("BC370953-FCE6-46B4-A4D5-6F30A25438E5")> Public Enum enuDeleteData
    enuDeleteNRecords
    enuDeletePastDate
    enuDeleteAll
End Enum



''' <summary>
''' None is 0, so an unset command id means no command; ids follow declaration order, for example
''' Exit is 1 and SendEmailAlert is 60.
''' </summary>
<Guid("63AC2951-FD56-469A-AFFB-49892559D3AF")> Public Enum enuCommandId
    enuNone
    enuExit
    enuModeChange
    enuModeChangeProgramatically
    enuCloseProfile
    enuOpenProfile
    enuSelectProfile
    enuCopyProfile
    enuNewProfile
    enuImportProfile
    enuDataPeriods_Update
    enuProfile_EditStrategy
    enuViewTODOList
    enuViewPatternSettings
    enuContinueTODOList
    enuFL_EditSymbols
    enuFL_RemoveSymbols
    enuFL_DeleteData
    enuMDI_ViewDataSettings
    enuMDI_ViewBrokerageSettings
    enuMenuReloadData
    enuReloadAllData
    enuSymbolReloadData
    enuViewOptionChain
    enuUpdateAllSessions
    enuSymbolUpdateAllSessions
    enuFL_ConfigureFL
    enuUpdatePortfolio
    enuTrainNeuralNetwork
    enuFLResort
    enuRunPortfolioSimulation
    enuCallFreeKeepGetReferences
    enuFL_SetQuickChart
    enuMDI_PrintReports
    enuCalculateGroupStatistics
    enuSaveMapAs
    enuTimeframesToVote
    enuOpenMap
    enuNewMap
    enuImportSymbols
    enuConnectToDatafeed
    enuDisconnectFromDatafeed
    enuOpenHandle
    enuCloseHandle
    enuRequestData
    enuInitializeRealTime
    enuRolloverContracts
    enuRunDSSAnalysis
    enuSetQuickTradeSymbol
    enuAddSymbol
    enuRemoveSymbol
    enuGetRTObjectsForSymbols
    enuUpdateServerSignals
    enuStartGameModeAsInstructor
    enuStartGameModeAsStudent
    enuDownloadDataForSymbol
    enuRemoveGroup
    enuImportSymbolsFromOmniScan
    enuEditEliteTraderSettings
    enuRunDynamicScansAnalysis
    enuSendEmailAlert

End Enum
