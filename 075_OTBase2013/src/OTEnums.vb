Imports System.Runtime.InteropServices

''' <summary>
''' Layout is sequential and strings are marshaled as BSTR, so the field order here is the
''' layout COM clients see. Reordering, inserting or retyping a field changes what they read.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("F76D32E2-E0D7-4DA6-BE18-5A5F2F0C4B34")> _
Public Structure TypeSymbolInfo

    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    Public nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.BStr)> Public sIndex As String
    <MarshalAs(UnmanagedType.BStr)> Public sSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sSubGroup As String
    Public dStartDate As Date
    Public dEndDate As Date
    Public fOpen As Single
    Public fhigh As Single
    Public fLow As Single
    Public fClose As Single
    Public fVOlume As Single
    Public fPrevClose As Single

End Structure

''' <remarks>
''' Structure created 20010611
''' </remarks>
<StructLayout(LayoutKind.Sequential), Guid("665C8924-F058-41DD-81DA-718E75BBFBED")> _
Public Structure TypeSysStats

    ' Fields...
    Public resParm() As Single            'Best parameter set

    Public nl As Integer                  'Number of long trades
    Public pl As Integer                  'Percent of long trades profitable
    Public lpp As Single                  'Long trade percent profit (Net/buy)
    Public ns As Integer                  'Number of short trades
    Public ps As Integer                  'Percent of short trades profitable
    Public spp As Single                  'Short trade percent profit (Net/buy)
    Public fNet As Single                 'Total dollar profit
    Public fAPR As Single                 'Annualized rate of return (Net/(buy*available days))
    Public nDaysInMarket As Integer       'days in the market
    Public fAvgPerTrade As Single         'Average Profit per trade in dollars
    Public nHitRate As Short
    Public nSigRate As Single
    Public dBTEndDate As Date

End Structure

''' <remarks>
''' Structure created 20011012
''' </remarks>
<StructLayout(LayoutKind.Sequential), Guid("F81FE4EC-3C0A-44A7-811F-1A51FD3C5DAD")> _
Public Structure TypeThrottleTrade

    ' Fields...
    Public sBroker As String
    Public sAccount As String
    Public oSymbol As tSymbol
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public sThrottleID As String
    Public nQuantity As Integer
    Public dLastPrice As Double
    Public bLong As Boolean
    Public dChokeStop As Double
    Public dChokeUpdate As Date
    Public dFundsNeeded As Double
    Public dMargin As Double
    Public bTrade As Boolean

End Structure


''' <summary>
''' How fSlippage is applied depends on nCalculationMethod. Under Net it is subtracted as a
''' price amount. Under Percent it is a fraction of price: a price of 50 with slippage 0.01 adds
''' 0.5, before commission.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("B70A905E-5AD8-45E0-84C4-586AC2CF2AE2")> _
Public Structure TypeTradeCommissions

    ' Public commission information:
    Public nCalculationMethod As enuCalculationMethod
    Public fSlippage As Single
    Public fEntryCommission As Single
    Public fExitCommission As Single

End Structure

''' <remarks>
''' Structure created 20010403
''' </remarks>
<StructLayout(LayoutKind.Sequential), Guid("54E790D4-FBCC-4039-8589-0C5C0A809147")> _
Public Structure TypeUserScale

    ' Fields...
    Public tDevScale As tScale            'The developer defined scale
    Public tUserScale As tScale           'The user defined scale
    Public bUsed As Boolean               'The developer defined scale was used [bool]
    Public bLogScale As Boolean           'Is this a log scale [bool]
    Public nChartZone As enuPCDChartZone  'The chart zone
    Public bUseThisScale As Boolean       'Use Dev Scale if false

End Structure

''' <remarks>
''' Enumeration created 20040107
''' </remarks>
<Guid("ED36A4E3-1B61-4B30-B5C0-463C46284840")> _
Public Enum enuAITrain As Integer

    enuAITrainNone
    enuAITrainResumeTraining
    enuAITrainFull

End Enum

''' <remarks>
''' Created 20011016
''' Moved from tTap.dll to OTBase2013.dll  -31 Jan 2007
''' </remarks>
<Guid("8ADB74D5-F979-48EF-833F-B19D4E602256")> _
Public Enum enuAccountValues

    ''' <summary>
    ''' Values start at 1, so an unassigned variable of this type (0) names no account value.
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


''' <summary>
''' Allocation Mode. Buying power allocation or exact share allocation
''' </summary>
''' <remarks>Initial Creation: 29 Apr 2007</remarks>
<Guid("B420E6CE-F740-4D83-8216-B1B63A7C145F")> _
Public Enum enuAllocationMode As Integer
    enuDefineSingleSymbolAllocation = 0
    enuDefineBuyingPower = 1
End Enum


''' <remarks>
''' Enumeration created 20011015
''' Moved from tTap.dll to OTBase2013.dll  -31 Jan 2007
''' </remarks>
<Guid("52D7F54F-294C-4C5E-B741-35490E131045")> _
Public Enum enuAnalyzedStrategies

    ''' <summary>
    ''' enuNone is 0 here, while enuBadTicksFilter.enuNone is 1.
    ''' </summary>
    enuNone = 0
    enuAll = 1
    enuSpecified = 2

End Enum

''' <remarks>
''' Enumeration created 20040524
''' </remarks>
<Guid("6CA8C3D8-3EB4-4BBE-9461-4698283A049E")> _
Public Enum enuBadTicksFilter As Integer

    ''' <summary>
    ''' enuNone here is 1, but enuAnalyzedStrategies.enuNone is 0. Qualify this name with its
    ''' enum, since both are in scope in this namespace.
    ''' </summary>
    enuNone = 1
    enuDefault = 2
    enuVT7 = 3
    enuOT2008 = 4

End Enum

''' <remarks>
''' Enumeration created 20010509
''' </remarks>
<Guid("9ADCAF0A-8878-485D-AD08-E6CC57A2BB65")> _
Public Enum enuBarPos

    enuBarPosLeft
    enuBarPosMiddle
    enuBarPosRight

End Enum

''' <remarks>
''' Enumeration added 20040317
''' </remarks>
<Guid("4A2A8022-24B1-4738-BD3A-0A44C19020C9")> _
Public Enum enuBasketType As Integer

    ''' <summary>
    ''' Starts at 1, so 0 names no basket type.
    ''' </summary>
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual = 2

End Enum


''' <remarks>
''' Enumeration created 20010101
''' </remarks>
<Guid("686688EF-60DC-4D9B-B0A0-8B7C9EC26B9B")> _
Public Enum enuBoxStyle

    enuBoxStyleNone = 0
    enuBoxStyleSimple = 1
    enuBoxStyleX = 2
    ''' <summary>
    ''' enuBoxStyleBoth is 3, which equals Simple (1) Or X (2).
    ''' </summary>
    enuBoxStyleBoth = 3

End Enum

''' <remarks>
''' Enumeration created 20050926
''' </remarks>
<Guid("A2881428-9914-46E7-AD7A-2C1A41C55DE5")> _
Public Enum enuBrokerHistory As Integer

    ''' <summary>
    ''' Starts at 1, so 0 names no history entry type.
    ''' </summary>
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold = 2
    enuBrokerHistoryCashDividend = 3
    enuBrokerHistoryCredit = 4
    enuBrokerHistoryMargin = 5
    enuBrokerHistoryOrderFlowRebate = 6
    enuBrokerHistoryOther = 7

End Enum

''' <remarks>
''' Enumeration created 20040107
''' </remarks>
<Guid("DDF773E8-D09F-4C18-A7DF-D8A5D7CE39EB")> _
Public Enum enuBrokerService As Integer

    enuBrokerServiceOrder
    enuBrokerServicePrices
    ''' <summary>
    ''' enuBrokerServiceAll is 2, not Order (0) Or Prices (1), so these are not bit flags and
    ''' All must be tested for by equality.
    ''' </summary>
    enuBrokerServiceAll

End Enum

''' <remarks>
''' Enumeration created 20010612
''' </remarks>
<Guid("352FC4A1-F4B0-478C-837A-08BC84DB2D07")> _
Public Enum enuCalculationMethod

    ''' <summary>
    ''' enuCalculationMethodNet is 0, so a default commission record uses the Net formula.
    ''' </summary>
    enuCalculationMethodNet         'Trade price - entry/exit commission - slippage
    enuCalculationMethodPercent     'Traded price + (traded price * slippage) + commission

End Enum


''' <remarks>
''' Enumeration created 20040301
''' </remarks>
<Guid("BAD034B6-DA8E-432E-9393-CC117E357524")> _
Public Enum enuCalculationType

    ''' <summary>
    ''' enuCalculationTypeHitRate is implicitly 0 and the next member is 2. No member has the
    ''' value 1.
    ''' </summary>
    enuCalculationTypeHitRate
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit = 3
    enuCalculationTypeAvgPerTrade = 4

End Enum

<Guid("0EB39EBA-22AA-4C5A-8BF6-68304DC33D7B")> _
Public Enum enuChartColorScheme As Integer

    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal
    enuChartColorSchemeGrey
    enuChartColorSchemeReversed
    ' original ClassicOT
    enuChartColorSchemeClasssicOT
    enuChartColorSchemeBlackWhite
    ''' <summary>
    ''' enuChartColorLast is an alias for enuChartColorSchemeBlackWhite (6), so the schemes span
    ''' 1 to 6. A new scheme needs this alias moved to it, and ToString on 6 may return either
    ''' name.
    ''' </summary>
    enuChartColorLast = enuChartColorSchemeBlackWhite

End Enum

''' <remarks>
''' Enumeration created 20010311
''' </remarks>
<Guid("626C2538-1892-4B78-BF95-08C05B42FD4E")> _
Public Enum enuChartField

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
    enuChartFieldClose = 32
    enuChartFieldBarEnds = 33

    ''' <summary>
    ''' enuChartFieldLastField is an alias for 33, so the indexes span 0 to 33.
    ''' enuChartFieldNone (-1) lies outside that range. A new field needs this alias moved to
    ''' it.
    ''' </summary>
    enuChartFieldLastField = enuChartFieldBarEnds

End Enum


''' <remarks>
''' Enumeration added 20040317
''' </remarks>
<Guid("BC3764F4-F149-4EA3-BCF8-55DBB25C6548")> _
Public Enum enuChartSpeed As Integer

    ''' <summary>
    ''' enuAnalyzeEntireChart is 1 and the rest follow as 2 to 4, so 0 names no speed.
    ''' </summary>
    enuAnalyzeEntireChart = 1
    enuVoteLineOnly
    enuCacheSignals
    enuFocusListSignalOnly

End Enum

''' <remarks>
''' Enumeration created 20010502
''' </remarks>
<Guid("1880FDA5-7E3F-4D28-84D3-90B9FCB88703")> _
Public Enum enuChartType
    ''' <summary>
    ''' The implicit values 0 to 3 match the numbers in the trailing comments, so the members
    ''' must keep this order.
    ''' </summary>
    enuChartTypeBar         '0 - OHL
    enuChartTypeCandle      '1 - Candle
    enuChartTypeLine        '2 - Closing Line
    enuChartTypeAuto        '3 - Automatic selection (Bar vs. Line)

End Enum


''' <remarks>
''' Command line args - derived from gx.GenCommand
''' </remarks>
<Guid("C1371958-F82A-463A-8EA6-01A3FD372558")> _
Public Enum enuCommandId

    'Data Vendor specified menu commands
    enuNone                             'for first time
    enuExit                             'this is a request to exit the application
    enuModeChange                       'this command indicates that a mode change has taken place
    enuModeChangeProgramatically        'this command indicates that a mode change has been requested programatically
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
    ' Add all future menu and other commands here.
    enuSaveMapAs            'Request to save the current active map as
    enuTimeframesToVote     'Request to set the current active map's time frames to vote.
    enuOpenMap              'Request to open a map
    enuNewMap               'Request to create a new map
    enuImportSymbols        'Request to import additional symbols into current database
    enuConnectToDatafeed         'Request to connect to the current datafeed, if not connected.
    enuDisconnectFromDatafeed    'Request to disconnect from the current datafeed, if connected.
    enuOpenHandle           'Request to open a handle to be used with a specific feature
    enuCloseHandle          'Request to close a handle
    enuRequestData          'Request data for a specific feature
    enuInitializeRealTime   'Request to initialize bar and tick events for current symbol
    enuRolloverContracts    'Request to rollover From current contract To new contract
    enuRunDSSAnalysis       'Request to Setup and Run a DSS analysis
    enuSetQuickTradeSymbol  'Request to set the current symbol in safe-trade

End Enum

''' <remarks>
''' Enumeration added 20040331
''' </remarks>
<Guid("2F3B51EE-D233-47CF-9618-DDFF652AFA14")> _
Public Enum enuCommissionReference

    ''' <summary>
    ''' enuTrade follows as 2, so 0 names no reference.
    ''' </summary>
    enuShareContract = 1
    enuTrade

End Enum


<Guid("ACBB8143-614A-4640-B9D3-71F13E9E5BE8")> _
Public Enum enuDPCalculationType As Integer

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

''' <remarks>
''' Enumeration added 20040317
''' </remarks>
<Guid("1E239976-2E8A-43AA-AB4E-D2E8D6A4C620")> _
Public Enum enuDPConfirmation As Integer

    enuDPConfirmationTimeFrame = 0
    enuDPConfirmationIndex = 1
    enuDPConfirmationSector = 2
    enuDPConfirmationGroup = 3
    enuDPConfirmationSubGroup = 4

End Enum

''' <remarks>
''' Enumeration created 20010313
''' </remarks>
<Guid("7F427320-85C8-4FC8-ADE0-8369B8B2CCE4")> _
Public Enum enuDataChangedType

    ''' <summary>
    ''' Starts at 1, so 0 names no change type.
    ''' </summary>
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged = 2
    enuRTData_ReduceBarsPC = 3
    enuRTData_StatusChanged = 4
    enuRTData_StatusChangedPC = 5

End Enum

''' <remarks>
''' Enumeration created 20011113
''' </remarks>
<Guid("813A5A4D-F7B9-42D1-B52B-583700FD27B6")> _
Public Enum enuDeleteData

    enuDeleteNRecords
    enuDeletePastDate
    enuDeleteAll

End Enum


''' <remarks>
''' Enumeration created 20000305
''' </remarks>
<Guid("66832CBF-DE8F-4555-92BC-FC384CD82D21")> _
Public Enum enuDirection

    ''' <summary>
    ''' Down is 0, so an unassigned direction reads as down.
    ''' </summary>
    enuDirectionDown    'The trend is down
    enuDirectionUp  'The trend is up

End Enum

''' <remarks>
''' Enumeration created 20000421
''' Approved Standards Committee Meeting 040605
''' </remarks>
<Guid("5A66E6DE-3136-489C-9FA7-8F41A78D020C")> _
Public Enum enuDrawCommand

    ''' <summary>
    ''' Members take implicit values from 0 in this order. This list is not in the same order as
    ''' enuGraphType, so a draw command's value is not its graph type's value: enuDrawArc is 26
    ''' while enuGraphTypeArc is 28, and enuDrawVLine is 30 while enuGraphTypeVLine is 31.
    ''' </summary>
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
    'Added 20070522
    enuFibonacciArc
    'Added 20070523
    enuGannFan
    'Added 20070527
    enuTironeLevels
    'Added 20070515
    enuDrawCycleLines
    'Added 20070530
    enuDrawFibonacciExt
    'Added 20081020
    enuDrawArc
    enuDrawEllipse
    'Added 20081031
    enuDrawRectangle
    'Added 20081125
    enuDrawParallelLines
    'Added 20081217
    enuDrawVLine
    ' end Chart Studio drawings
    enuDrawArrow

    'Added 20090717
    enuDrawTarget
    enuDrawInRange
    enuDrawOutRange

    enuDrawSineWave

End Enum

''' <remarks>
''' Enumeration added 20040128	</remarks>
<Guid("658DD893-4F36-488E-868A-1FD79474FF26")> _
Public Enum enuErrorCode As Integer

    ''' <summary>
    ''' Zero means success and every failure is below zero, so a result can be tested with &lt;
    ''' 0.
    ''' </summary>
    enuSuccess = 0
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

    enuErrorSlaveRetryingConnection = -43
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
    ''' The sequence jumps from -60 to -70, so -61 to -69 belong to no member. All errors are
    ''' negative and success is exactly 0.
    ''' </summary>
    enuErrorHistoryServerServerFull = -70
    enuErrorStreamingServerStackFull = -71
    enuErrorHistoryServerStackFull = -72
    enuErrorStreamingServerUnknown = -73
    enuErrorHistoryServerUnknown = -74
    enuErrorSetServerInsterestTimeout = -75

End Enum


''' <remarks>
''' Enumeration created 20040501
''' </remarks>
<Guid("3939454A-A4DA-4BA7-BDD3-C2E9F6D2FF2C")> _
Public Enum enuEventPriority

    ''' <summary>
    ''' Several names share a value: 0 is enuPriorityMin, enuPriorityHighest and enuPriority0,
    ''' and 1 is enuPriorityNone, enuPriorityLowest and enuPriorityMax. A lower number is a
    ''' higher priority. Enum.ToString on a shared value may return any of its names, so compare
    ''' values, not names.
    ''' </summary>
    enuPriorityMin = 0
    enuPriorityHighest = enuPriorityMin
    enuPriority0 = enuPriorityMin
    enuPriorityNone = 1
    enuPriorityLowest = enuPriorityNone
    enuPriorityMax = enuPriorityNone

End Enum

''' <remarks>
''' Enumeration created 20020819
''' </remarks>
<Guid("CB3D3C06-87C0-4DD1-B6D2-5127E1A15866")> _
Public Enum enuFLColumnClass

    enucolumnClassNone
    enuColumnClassVisual
    enuColumnClassProfile
    enuColumnClassDatabase
    enuColumnClassIntraday
    enuColumnClassMTSignal

End Enum

''' <remarks>
''' Enumeration created 20020722
''' </remarks>
<Guid("055B47FC-CAEB-45F0-9822-823A3B35CCC3")> _
Public Enum enuFLGrid

    ''' <summary>
    ''' Each grid value is a distinct bit from 1 to 32, so grids can be combined with Or and
    ''' tested with And.
    ''' </summary>
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32

End Enum

<Guid("C392822D-72E8-4220-BFDE-5EC0243132A0")> _
Public Enum enuField

    ''' <summary>
    ''' Each field is a single bit, so a set of fields is one Integer built with Or and tested
    ''' with And. These are not the indexes used by enuChartField: enuFieldHigh is 2 but
    ''' enuChartFieldHigh is 1, so convert between the two by name, not by value.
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
    ''' enuFieldAll is 2147483647 (Integer.MaxValue, bits 0 to 30 all set), so it covers every
    ''' field bit here, up to 16777216 (bit 24), and any bit added later up to bit 30. The sign
    ''' bit is excluded.
    ''' </summary>
    enuFieldAll = 2147483647

End Enum

''' <remarks>
''' Enumeration created 20010313
''' </remarks>
<Guid("00180823-871E-4140-B725-7D0745A8A84F")> _
Public Enum enuFieldType

    enuFieldTypeString
    enuFieldTypeDate
    enuFieldTypeBoolean
    enuFieldTypeLong
    enuFieldTypeSingle
    enuFieldTypeDouble
    enuFieldTypeBinary

End Enum

''' <remarks>
''' Enumeration added 20040520
''' </remarks>
<Guid("2B22DE7B-8E46-4AB4-8336-3EFD7767E373")> _
Public Enum enuFillStyle As Integer

    enuFillStyleTransparent = 1
    enuFillStyleOpaque = 2

End Enum

Public Enum enuFilledPriceType As Integer
    FilledWithClose
    FilledWithOpen
    FilledWithStop
    FilledWithLimit
End Enum


''' <remarks>
''' Design review 041007.
''' </remarks>
<Guid("D8BCD4EE-3EAE-4F5C-86B2-9062B07BA6D0")> _
Public Enum enuFulcrumProp

    ''' <summary>
    ''' &amp;HC8 is 200. Every later member counts up by one from here, giving the values in the
    ''' trailing comments. Blank lines do not affect numbering, but inserting a member shifts
    ''' every later value and leaves those comments wrong.
    ''' </summary>
    enuLinePropTradingCushionWidth = &HC8     '= 200
    enuLinePropTradingCushionColor        '= 201
    enuLinePropTradingCushionStyle        '= 202
    enuLinePropFulcrumCushionWidth        '= 203
    enuLinePropFulcrumCushionColor        '= 204
    enuLinePropFulcrumCushionStyle        '= 205
    enuLinePropFulcrumWidth               '= 206
    enuLinePropFulcrumColor               '= 207
    enuLinePropFulcrumStyle               '= 208

    enuLinePropDate1                      '= 209
    enuLinePropDate2                      '= 210
    enuLinePropDateMid                    '= 211
    enuLinePropPrice1                     '= 212
    enuLinePropPrice2                     '= 213
    enuLinePropPriceMid                   '= 214

    enuLinePropTag                        '= 215

    enuLinePropTradingCushion             '= 216
    enuLinePropFulcrumCushion             '= 217
    enuLinePropTradingCushionUnit         '= 218
    enuLinePropFulcrumCushionUnit         '= 219
    enuLinePropTradingCushionActive       '= 220
    enuLinePropFulcrumCushionActive       '= 221
    enuLinePropATRPeriods                 '= 222
    enuLinePropTradeCondition             '= 223
    enuLinePropDateActivated              '= 224
    enuLinePropDateExpired                '= 225
    enuLinePropExpired                    '= 226
    enuLinePropEditingTradingParams       '= 227

    enuLinePropEndTBO                     '= 228

End Enum


''' <summary>
''' Global Currency Indicator field values
''' </summary>
''' <remarks>
''' Created 20080808
''' </remarks>
<Guid("7557633D-E958-4A89-95D5-1300132F9163")> _
Public Enum enuGlobalCurrencyIndicator

    ''' <summary>
    ''' Zero is reserved as invalid, so an unassigned indicator can be told apart from a real
    ''' one (1 to 3).
    ''' </summary>
    enuInvalid = 0
    enuGlobalCurrencyBase
    enuGlobalCurrencyCounter
    enuGlobalCurrencyNotPresent


End Enum

''' <remarks>
''' Enumeration updated 20080304
''' </remarks>
<Guid("C845DBAB-D051-493B-ACFD-4A097A04E062")> _
Public Enum enuGraphProp

    ''' <summary>
    ''' Members count up from -9999, so enuGraphPropShowAcrossAllTimeframes is -9992. A new
    ''' member added at the end gets -9991.
    ''' </summary>
    enuGraphPropChartZone = -9999
    enuGraphPropDataPeriod
    enuGraphPropDataCompression
    enuGraphType
    enuGraphActive
    enuGraphPoints
    enuGraphTPExchange
    enuGraphPropShowAcrossAllTimeframes

End Enum

''' <remarks>
''' Enumeration created 20000421
''' </remarks>
<Guid("B5511B6B-4BFB-474E-8A5A-440990566E71")> _
Public Enum enuGraphType

    ''' <summary>
    ''' Members take implicit values from 0, so each one's number depends on its position.
    ''' enuGraphTypePitchfork is 19, enuGraphTypeEllipse 27, enuGraphTypeArc 28 and
    ''' enuGraphTypeSineWave 35. Inserting or removing a member renumbers everything below it.
    ''' </summary>
    enuGraphTypeOther
    enuGraphTypeText
    enuGraphTypeLine
    enuGraphTypeSegment
    enuGraphTypeRay
    enuGraphTypeSupport
    enuGraphTypeSystem
    enuGraphTypeEights
    enuGraphTypeAlert
    enuGraphTypeSignalsArray
    enuGraphTypeSignal
    enuGraphTypeZigZag
    enuGraphTypeFibonacciRetracement
    enuGraphTypeRewardRisk
    enuGraphTypePatternAssistant
    enuGraphTypeChart           ' Used for DPs like EquiySpread
    enuGraphTypeEquityCurve     ' Used for the STX Trade History 060809
    enuGraphTypeFulcrum         ' Added 081004
    enuGraphTypeStrategyFinderCurve 'Added 20090422
    enuGraphTypePitchfork           'Added 20070512


    ' Chart Studio graph types

    ' Don't move this... 20080609
    ' Original Chart Studio order for backward compatibility.
    enuGraphTypeRegressionChannel
    enuGraphTypeFibonacciArc
    ' End Chart Studio graph types

    enuGraphTypeGannFan
    enuGraphTypeTironeLevels
    enuGraphTypeCycleLines
    ' 27 Apr 2007  added FibonacciExt here 
    enuGraphTypeFibonacciExt
    ' end Chart Studio graph types
    ' Added 20081109
    enuGraphTypeRectangle
    enuGraphTypeEllipse
    enuGraphTypeArc
    'Added 20081125
    enuGraphTypeParallelLines
    'Added 20081217
    enuGraphTypeArrow
    'Added 20081217
    enuGraphTypeVLine
    ' 29 Jan 2009 still need the others in order
    enuGraphTypeTarget
    enuGraphTypeInsideRange
    enuGraphTypeOutsideRange
    enuGraphTypeSineWave

End Enum

''' <remarks>
''' Enumeration created 20010509
''' </remarks>
<Guid("25FB6901-DC90-4080-B79F-8F61D6116A05")> _
Public Enum enuGroupVotingMethod

    ''' <summary>
    ''' enuAll and enuPercentage follow as 2 and 3, so 0 names no voting method.
    ''' </summary>
    enuMajority = 1     'Appears as Majority Rules in the GUI
    enuAll      'Appears as All Must Agree in the GUI
    enuPercentage

End Enum

''' <remarks>
''' Enumeration added 20040324
''' </remarks>
<Guid("B113C8D9-ABD7-4599-BD08-D9522DE2DC54")> _
Public Enum enuHigherTimeframesMethod As Integer

    ''' <summary>
    ''' Zero is reserved as invalid, and the methods follow as 1 to 3.
    ''' </summary>
    enuInvalid = 0
    enuAlign
    enuUsePreviousBar
    enuUseCurrentBar

End Enum

<Guid("DCFB9D2B-E8A1-4339-B900-8B0E7DABD3EA")> _
Public Enum enuImportType As Integer

    enuImportInvalid = -1
    enuImportTypeExcel = 0
    enuImportTypeMDB
    enuImportTypeText
    ''' <summary>
    ''' NUMBER_IMPORT_TYPES takes the value 3, the count of the valid types 0 to 2. A new import
    ''' type must go above it so the count stays right. enuImportInvalid (-1) is outside that
    ''' range.
    ''' </summary>
    NUMBER_IMPORT_TYPES

End Enum

''' <remarks>
''' Enumeration created 20010227
''' </remarks>
<Guid("8F8ADEA4-8536-4B83-BF4E-79918E50FF60")> _
Public Enum enuIndicatorType

    enuIndicatorTypeUnknown     'Indicator not defined
    enuIndicatorTypePriceBased  'Indicator support or resistance line calculated from price data
    enuIndicatorTypePriceEnvelope   'Indicator operates across support and resistance lines
    enuIndicatorTypeZeroBased     'Indicator buy and sell threshold above and below zero value
    enuIndicatorTypeOscillator    'Indicator known as a bounded or bipolar oscillator
    enuIndicatorTypeLevel         'Indicator buy and sell crosses above and below a level
    enuIndicatorTypeAccumulation    'Indicator buy and sell crosses a short versus long accumulation oscillator
    enuIndicatorTypeCustomFilter    'Indicator defines its own unique calculations for entry and exit
    enuIndicatorTypeVolumeBased   'Indicator based solely on volume

End Enum

''' <remarks>
''' Enumeration created 20030624
''' </remarks>
<Guid("6137AA64-5E35-4C4E-B57F-0E4070225327")> _
Public Enum enuKeyMasks

    ''' <summary>
    ''' Each modifier is a distinct bit, so Shift plus Ctrl is 3 and Ctrl plus Alt is 6.
    ''' </summary>
    enuShiftMask = 1
    enuCtrlMask = 2
    enuAltMask = 4

End Enum

''' <remarks>
''' Enumeration created 20081105
''' </remarks>
<Guid("867F9129-224A-4D66-B913-D53295514B00")> _
Public Enum enuLineFlags As Short

    B = 22
    BF = 38

End Enum

''' <remarks>
''' Enumeration created 20020204
''' </remarks>
<Guid("68308D79-A961-4DA3-A050-60852924EFD2")> _
Public Enum enuLineStyle

    ''' <summary>
    ''' enuLineStyleFirst and enuLineStyleSolid are both 0, and enuLineStyleLast and
    ''' enuLineStyleDashDotDot are both 4, so First to Last walks all five styles. A new style
    ''' must move the Last alias.
    ''' </summary>
    enuLineStyleFirst
    enuLineStyleSolid = enuLineStyleFirst
    enuLineStyleDash
    enuLineStyleDot
    enuLineStyleDashDot
    enuLineStyleDashDotDot
    enuLineStyleLast = enuLineStyleDashDotDot

End Enum

''' <remarks>
''' Enumeration added 20040407
''' </remarks>
<Guid("E7B1AF4C-1A3D-4FD4-911B-1BDE8FD7477D")> _
Public Enum enuListRunOptions As Integer

    enuCurrentList = 1
    enuAllListsInProfile

End Enum

''' <remarks>
''' Created 20020214
''' </remarks>
<Guid("FC260134-A71B-462D-BBB2-2C1829A7214A")> _
Public Enum enuLockType

    ''' <summary>
    ''' Members follow as 0 to 5. Their order is their number.
    ''' </summary>
    enuLockSymbolCurrent = 0
    enuLockSymbolSector
    enuLockSymbolGroup
    enuLockSymbolSubGroup
    enuLockSymbolIndex
    enuLockSymbolSymbol

End Enum

''' <remarks>
''' Enumeration created 20070216
''' </remarks>
<Guid("2575F5A0-1C3A-4DCF-9D9F-68FF547A26FE")> _
Public Enum enuMode

    ''' <summary>
    ''' Values run in declaration order from STARTUP_MODE = 0 to HOT_STRATEGY_FINDER_MODE = 11.
    ''' The members marked not used still hold 2 to 5, so removing them would renumber
    ''' MARKET_MODE and every mode after it.
    ''' </summary>
    STARTUP_MODE = 0
    REAL_MODE

    ' Not used
    LAB_MODE
    GAME_MODE
    AUTO_MODE
    WELCOME_MODE

    ' Actionpoints-specific modes
    MARKET_MODE
    SIGNALS_MODE
    TRADES_MODE
    REMOTE_MODE

    SIMULATION_MODE

    ' To disable when inactive.
    HOT_STRATEGY_FINDER_MODE

End Enum

''' <remarks>
''' Enumeration created 20030721
''' </remarks>
<Guid("0AF0DEB6-C1C5-498A-9E36-01B10B9C3CFB")> _
Public Enum enuModelingDataUpdate As Integer

    ''' <summary>
    ''' Zero is reserved as invalid, and the update choices follow as 1 to 3.
    ''' </summary>
    enuInvalid = 0
    enuOnFirstUse
    enuOpenProfile
    enuManual

End Enum


Public Enum enuMoneyZoneBoundaries As Integer

    enuDefault = 0
    enuWeekly
    enuMonthly
    enuQuartly

End Enum

''' <remarks>
''' Enumeration created 20040720
''' </remarks>
<Guid("F0D7D1B9-2021-4978-A4E1-26EF2679BE14")> _
Public Enum enuMoneyZoneHistorical As Integer

    enuHistorical
    enuCurrent
    enuAll

End Enum


''' <remarks>
''' Enumeration created 20040113
''' Approved Standards Committee Meeting 040618
''' </remarks>
<Guid("89E3738F-B6EF-48E6-B4E7-6633BCE51A8D")> _
Public Enum enuMoneyZoneUnit

    enuMoneyZoneUnitNone
    enuMoneyZoneUnitTicksPerIncrement
    enuMoneyZoneUnitPointsPerIncrement
    enuMoneyZoneUnitIncrements

End Enum

''' <remarks>
''' Enumeration created 20070726
''' </remarks>
<Guid("8349A2BD-AD14-484A-B71E-ED27E7F9827B")> _
Public Enum enuMouseButtons
    ''' <summary>
    ''' Buttons are distinct bits (1, 2, 4), so several pressed buttons can be held in one
    ''' value.
    ''' </summary>
    enuLeftButton = &H1
    enuRightButton = &H2
    enuMiddleButton = &H4
End Enum
