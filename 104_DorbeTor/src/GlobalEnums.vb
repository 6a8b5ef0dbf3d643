' Declares the shared enumerations used by the program's interfaces and structures for broker
' history, account values, chart drawing, backtest calculations, scanning and application
' commands. Each enum carries a fixed Guid, so it keeps one identity when exposed through COM. All
' but two enums give their members explicit values, so integers that are stored or marshalled keep
' their meaning. Two enums repeat their top value in a bound member. Three enums each have a
' member named enuNone, with values 0, 1 and 0, so a bare enuNone is ambiguous and must be
' qualified by its enum type.
Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices

<Guid("69880AB3-A5EC-4F2D-A7BD-A7E9A35B530E")> _
Public Enum enuBrokerHistory
    ''' <summary>
    ''' Values start at 1, so a zero-initialised field of this type matches no named member.
    ''' </summary>
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold = 2
    enuBrokerHistoryCashDividend = 3
    enuBrokerHistoryCredit = 4
    enuBrokerHistoryMargin = 5
    enuBrokerHistoryOrderFlowRebate = 6
    enuBrokerHistoryOther = 7
End Enum

<Guid("EFF75597-87DD-4569-A7EC-0733616F67F6")> _
Public Enum enuBrokerService
    ''' <summary>
    ''' enuBrokerServiceAll is its own value 2, not a combination of the other two (0 Or 1 is 1), so
    ''' these members cannot be combined as bit flags.
    ''' </summary>
    enuBrokerServiceOrder = 0
    enuBrokerServicePrices = 1
    enuBrokerServiceAll = 2
End Enum


<Guid("B481247A-48C4-4243-8048-67A9A7C87535")> _
Public Enum enuAccountValues
    ''' <summary>
    ''' Numbered consecutively from 1 to 19. Each ...woOpenOrders member sits directly after its
    ''' counterpart: 4 and 5, 6 and 7, 8 and 9.
    ''' </summary>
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

<Guid("4F33B235-0A78-402E-BB93-BA74A9E8959F")> _
Public Enum enuChartColorScheme
    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal = 2
    enuChartColorSchemeGrey = 3
    enuChartColorSchemeReversed = 4
    enuChartColorSchemeClasssicOT = 5
    enuChartColorSchemeBlackWhite = 6
    enuChartColorSchemeDark = 7
    ''' <summary>
    ''' enuChartColorLast repeats 7, the value of enuChartColorSchemeDark, so a loop from
    ''' enuChartColorSchemeCustom to enuChartColorLast visits schemes 1 to 7. Converting 7 to text
    ''' may yield either name.
    ''' </summary>
    enuChartColorLast = 7
End Enum


<Guid("E5718E87-E890-48FB-BAF0-29BF12A3C142")> _
Public Enum enuBasketType
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual = 2
End Enum

<Guid("8A3D8F4D-4BCF-47D0-B6AA-6796946F5578")> _
Public Enum enuBarPos
    ''' <summary>
    ''' Zero-based, so the default value of a field of this type is enuBarPosLeft.
    ''' </summary>
    enuBarPosLeft = 0
    enuBarPosMiddle = 1
    enuBarPosRight = 2
End Enum

<Guid("AC447B49-F1C9-4353-89B5-5E1DF3D4F473")> _
Public Enum enuAnalyzedStrategies
    ''' <summary>
    ''' enuNone is 0 here, so an unset field of this type, such as nAnalyzedStrategies in a new
    ''' TypeAnalyzeSettings, reads as enuNone.
    ''' </summary>
    enuNone = 0
    enuAll = 1
    enuSpecified = 2
End Enum
 

<Guid("D03FFF7E-C253-4338-B640-301FFC6C9E97")> _
Public Enum enuCalculationMethod
    enuCalculationMethodNet = 0
    enuCalculationMethodPercent = 1
End Enum

<Guid("8C33E096-4A1F-4AC0-943F-C2E8DB6A172F")> _
Public Enum enuCalculationType
    enuCalculationTypeHitRate = 0
    ''' <summary>
    ''' No member has the value 1, so an integer 1 cast to this type matches no named member.
    ''' </summary>
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit = 3
    enuCalculationTypeAvgPerTrade = 4
End Enum

 
<Guid("5E79B2C1-682F-4E60-A622-E0892D5FBD3C")> _
Public Enum enuBoxStyle
    ''' <summary>
    ''' enuBoxStyleBoth equals enuBoxStyleSimple Or enuBoxStyleX (1 Or 2 = 3), so the values combine
    ''' like bit flags, although the enum has no Flags attribute.
    ''' </summary>
    enuBoxStyleNone = 0
    enuBoxStyleSimple = 1
    enuBoxStyleX = 2
    enuBoxStyleBoth = 3
End Enum

<Guid("17112C8D-D1EE-4F73-A2BC-70227A3D84F0")> _
Public Enum enuChartField
    ''' <summary>
    ''' enuChartFieldNone is -1, outside the 0 to 33 range that all the other members cover.
    ''' </summary>
    enuChartFieldNone = -1
    enuChartFieldOpen = 0
    enuChartFieldHigh = 1
    enuChartFieldLow = 2
    enuChartFieldLast = 3
    enuChartFieldPrevClose = 4
    enuChartFieldVolume = 5
    enuChartFieldOpenInt = 6
    enuChartFieldNet = 7
    enuChartFieldNetPct = 8
    enuChartField52WeekHigh = 9
    enuChartField52WeekLow = 10
    enuChartFieldTradeTime = 11
    enuChartFieldTradeSize = 12
    enuChartFieldBidIndicator = 13
    enuChartFieldBid = 14
    enuChartFieldAsk = 15
    enuChartFieldBidSize = 16
    enuChartFieldAskSize = 17
    enuChartFieldBidExchange = 18
    enuChartFieldAskExchange = 19
    enuChartFieldBarOpen = 20
    enuChartFieldBarHigh = 21
    enuChartFieldBarLow = 22
    enuChartFieldBarClose = 23
    enuChartFieldBarPrevClose = 24
    enuChartFieldBarVolume = 25
    enuChartFieldBarNet = 26
    enuChartFieldBarNetPct = 27
    enuChartFieldSymbol = 28
    enuChartFieldCountry = 29
    enuChartFieldExchange = 30
    enuChartFieldType = 31
    enuChartFieldClose = 32 'bars now have last and close fields
    enuChartFieldBarEnds = 33
    ''' <summary>
    ''' enuChartFieldLastField repeats 33, the value of enuChartFieldBarEnds, so a loop from 0 To
    ''' enuChartFieldLastField covers 34 fields.
    ''' </summary>
    enuChartFieldLastField = 33
End Enum

<Guid("5A70863B-4C1D-4E47-BEDF-C0E4D05030CD")> _
Public Enum enuChartSpeed
    enuAnalyzeEntireChart = 1
    enuVoteLineOnly = 2
    enuCacheSignals = 3
    enuFocusListSignalOnly = 4
End Enum

<Guid("87F4B009-700A-4D69-88A4-98C4D31778FB")> _
Public Enum enuChartType
    enuChartTypeBar = 0
    enuChartTypeCandle = 1
    enuChartTypeLine = 2
    enuChartTypeAuto = 3
End Enum

<Guid("3069CACA-A43C-49E3-BDB1-DDF5512C6008")> _
Public Enum enuBadTicksFilter
    ''' <summary>
    ''' enuNone is 1 here but 0 in enuAnalyzedStrategies, so values of the two types are not
    ''' interchangeable, even for the member they share by name.
    ''' </summary>
    enuNone = 1
    enuDefault = 2
    enuVT7 = 3
    enuOT2008 = 4
End Enum

<Guid("E9770527-F2BA-4886-8D2E-DD8E0447EB93")> _
Public Enum ScrollDirection As Integer
    Horizontal = 0
    Vertical = 1
End Enum

<Guid("01A9F61D-3927-4597-8F19-8801540A84CD")> _
Public Enum enuAllocationMode
  enuDefineSingleSymbolAllocation = 0
  enuDefineBuyingPower = 1
End Enum
<Guid("8AEEA53A-3E5F-46C0-A5C0-1013BE2DF398")> _
Public Enum enuAITrain
    ''' <summary>
    ''' No explicit values, so the members take 0, 1 and 2 in declaration order. Inserting a member
    ''' shifts the value of every member after it.
    ''' </summary>
    enuAITrainNone
    enuAITrainResumeTraining
    enuAITrainFull
End Enum

<Guid("7F4B5CCD-BB76-439F-8F74-89A806FF6454")> _
Public Enum enuCommandId
  ''' <summary>
  ''' Numbered implicitly from 0 in declaration order: enuExit is 1, enuModeChange is 2 and
  ''' enuModeChangeProgramatically is 3. Adding, removing or moving a member changes the value of
  ''' every member after it.
  ''' </summary>
  enuNone
  enuExit 'exit app
  enuModeChange 'with confirmation
  enuModeChangeProgramatically 'no confirmation
  enuCloseProfile 'close profile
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
  enuUpdatePortfolio 'from trade window (stop-loss update frequency child)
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
  enuCalcATMColumns
  enuCysaTroAddList
  enuCysaTroRemoveList
  enuCysaTroAddSymbol
  enuCysaTroRemoveSymbol
  enuFLFreeObjectsForSymbol
End Enum
