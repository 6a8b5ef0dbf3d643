Imports System.Runtime.InteropServices

<Guid("44DCCB96-24F7-4F76-853D-4203F08DB82D")> _
Public Enum enuAITrain
    enuAITrainNone = 0
    enuAITrainResumeTraining = 1
    enuAITrainFull = 2
End Enum

<Guid("7EF32041-71B4-452B-9CAC-36A0ABB1A79B")> _
Public Enum enuAllocationMode
     enuDefineSingleSymbolAllocation = 0           'TradeAllocationObjects (generally Funds) are defined per Account or be defined as occurring for a single Symbol
     enuDefineBuyingPower = 1                       'TradeAllocationObjects are defined per Account or as a percent of Buying Power
End Enum

<Guid("5BDB2488-DC12-4BA6-A84D-C4A51841E6DB")> _
Public Enum enuAnalyzedStrategies
    ''' <summary>
    ''' enuNone, enuAll and enuInvalid recur in other enums with different values; enuAll is 1 here
    ''' and 2 in enuGroupVotingMethod. They must be qualified with the enum name.
    ''' </summary>
    enuNone = 0
    enuAll = 1
    enuSpecified = 2
End Enum

<Guid("115F41E3-D8F9-427C-AACA-1240BD65E673")> _
Public Enum enuBadTicksFilter
    ''' <summary>
    ''' Numbering starts at 1, so a field left at its default of 0 holds no member of this enum.
    ''' </summary>
    enuNone = 1
    enuDefault = 2
    enuVT7 = 3
    enuOT2008 = 4
End Enum

<Guid("8F32C8BC-56FF-4C82-A65C-6C71800D8619")> _
Public Enum enuBarPos
    enuBarPosLeft = 0
    enuBarPosMiddle = 1
    enuBarPosRight = 2
End Enum

<Guid("E56B0D5E-A7E7-488D-849A-0053B36E6CDB")> _
Public Enum enuBasketType
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual = 2
End Enum

<Guid("2B1B19C2-80DD-4F97-B611-011112318059")> _
Public Enum enuDrawCommand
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
    enuDrawPublish = 17 ' Must also change the one in Chartdraw/enumerations.vb
    enuDrawFulcrum = 18 ' Must also change the one in Chartdraw/enumerations.vb
    enuRegressionChannel = 19 ' Must also change the one in Chartdraw/enumerations.vb
    enuPitchfork = 20 ' Must also change the one in Chartdraw/enumerations.vb
    enuFibonacciArc = 21 ' Must also change the one in Chartdraw/enumerations.vb
    enuGannFan = 22 ' Must also change the one in Chartdraw/enumerations.vb
    enuTironeLevels = 23 ' Must also change the one in Chartdraw/enumerations.vb
    enuDrawCycleLines = 24 ' Must also change the one in Chartdraw/enumerations.vb
    enuDrawFibonacciExt = 25 ' Must also change the one in Chartdraw/enumerations.vb
    enuDrawArc = 26 ' Must also change the one in Chartdraw/enumerations.vb
    enuDrawEllipse = 27 ' Must also change the one in Chartdraw/enumerations.vb
    enuDrawRectangle = 28 ' Must also change the one in Chartdraw/enumerations.vb
    enuDrawParallelLines = 29
    enuDrawVLine = 30
    enuDrawArrow = 31
    enuDrawTarget = 32
    enuDrawInRange = 33
    enuDrawOutRange = 34
    enuDrawSineWave = 35
End Enum

<Guid("F2C34C36-7DAA-483F-9778-786BCA904CAF")> _
Public Enum enuCalculationType
    enuCalculationTypeHitRate = 0
    ''' <summary>
    ''' Value 1 is not assigned, so code stepping through the integers from 0 to 4 will meet a value
    ''' that is not a member.
    ''' </summary>
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit = 3
    enuCalculationTypeAvgPerTrade = 4
End Enum

<Guid("3E3950D7-9647-4BD4-BC78-980B8AFE5ACD")> _
Public Enum enuCalculationMethod
    enuCalculationMethodNet = 0
    enuCalculationMethodPercent = 1
End Enum

<Guid("A3608D09-4551-4EB1-AA60-248C267E22AB")> _
Public Enum enuCommandId
    ''' <summary>
    ''' Values run 0 to 52 without gaps, so the next command takes 53.
    ''' </summary>
    enuNone = 0                             'Note: this number can never be longer than two digits in length
    enuExit = 1                             'Command ID for Exit
    enuModeChange = 2
    enuModeChangeProgramatically = 3        'Command to change mode from drawing data to programmatically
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
End Enum

<Guid("CCCD79E6-9452-436E-9498-8D066DD9CEBB")> _
Public Enum enuAccountValues
    ''' <summary>
    ''' Numbering starts at 1, so 0 is not a member and can signal an unset value.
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

<Guid("E180A81C-828B-477D-8579-FEBBC0B88F75")> _
Public Enum enuBoxStyle
    enuBoxStyleNone = 0
    enuBoxStyleSimple = 1
    enuBoxStyleX = 2
    enuBoxStyleBoth = 3
End Enum

<Guid("7A5F7EE1-4A7D-47E2-95BD-0AE538056DB7")> _
Public Enum enuBrokerHistory
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold = 2
    enuBrokerHistoryCashDividend = 3
    enuBrokerHistoryCredit = 4
    enuBrokerHistoryMargin = 5
    enuBrokerHistoryOrderFlowRebate = 6
    enuBrokerHistoryOther = 7
End Enum

<Guid("D700D054-CA28-44BF-A33C-9505AE9D5C90")> _
Public Enum enuChartSpeed
    enuAnalyzeEntireChart = 1
    enuVoteLineOnly = 2
    enuCacheSignals = 3
    enuFocusListSignalOnly = 4
End Enum

<Guid("CFD381BC-D6D2-49D7-A95A-B9C484CD5108")> _
Public Enum enuCommissionReference
    enuShareContract = 1
    enuTrade = 2
End Enum

<Guid("8A1F093F-7547-4FD8-B22A-6B4EC05346D3")> _
Public Enum enuBrokerService
    enuBrokerServiceOrder = 0
    enuBrokerServicePrices = 1
    enuBrokerServiceAll = 2
End Enum

<Guid("8C5F578D-26ED-4857-873A-22AB3BC18A35")> _
Public Enum enuChartField
    ''' <summary>
    ''' -1 marks no field, and real fields are 0-based and contiguous up to 33. enuChartFieldVolume
    ''' is 5 while enuFieldVolume is 128, so mapping onto the enuField flags needs a lookup, not 1
    ''' &lt;&lt; n.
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
    enuChartFieldClose = 32
    enuChartFieldBarEnds = 33
    ''' <summary>
    ''' Alias of enuChartFieldBarEnds. Loops bounded by it include 33, so a new field means raising
    ''' this value too.
    ''' </summary>
    enuChartFieldLastField = 33

End Enum

<Guid("D26E8853-7821-4F9D-B017-C2EAAF634021")> _
Public Enum enuChartType
    enuChartTypeBar = 0
    enuChartTypeCandle = 1
    enuChartTypeLine = 2
    enuChartTypeAuto = 3
End Enum

<Guid("F93968B4-81BA-45D7-8F3E-72173E79177A")> _
Public Enum enuChartColorScheme
    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal = 2
    enuChartColorSchemeGrey = 3
    enuChartColorSchemeReversed = 4
    enuChartColorSchemeClasssicOT = 5
    enuChartColorSchemeBlackWhite = 6
    ''' <summary>
    ''' Alias of enuChartColorSchemeBlackWhite, bounding the range 1 to 6. It has to follow any new
    ''' scheme.
    ''' </summary>
    enuChartColorLast = 6
End Enum

<Guid("95D2ADF6-A174-4BC0-A35B-A8CCAB9C7131")> _
Public Enum enuDPConfirmation
    enuDPConfirmationTimeFrame = 0
    enuDPConfirmationIndex = 1
    enuDPConfirmationSector = 2
    enuDPConfirmationGroup = 3
    enuDPConfirmationSubGroup = 4
End Enum

<Guid("534000C4-2DE8-43C5-8D47-26AE03F01569")> _
Public Enum enuDPCalculationType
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
    enuDPCalculationWildersPivots = 11             ' Must also change the one in Chartdraw/enumerations.vb
    enuDPCalculationDynamicTarget = 12
End Enum

<Guid("716F2B37-26CF-4A4C-93C0-6D2F5C58E682")> _
Public Enum enuDataChangedType
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged = 2
    enuRTData_ReduceBarsPC = 3
    enuRTData_StatusChanged = 4
    enuRTData_StatusChangedPC = 5
End Enum

<Guid("736721F1-812B-492F-A532-F36342C9607F")> _
Public Enum enuDeleteData
    enuDeleteNRecords = 0
    enuDeletePastDate = 1
    enuDeleteAll = 2
End Enum

<Guid("B1A137AC-A0DF-4879-BD8B-B9D438E42BFC")> _
Public Enum enuDirection
    ''' <summary>
    ''' Down is 0 here, while enuTradeDirection uses 1 for up and 2 for down, so one cannot be cast
    ''' into the other.
    ''' </summary>
    enuDirectionDown = 0
    enuDirectionUp = 1
End Enum

<Guid("C0DF72FA-09FB-4D7B-AE37-A914B04BFC94")> _
Public Enum enuErrorCode
    ''' <summary>
    ''' Zero is success and every failure is negative, so a test for a value below zero catches all
    ''' errors. Codes -61 to -69 are not assigned, so the negative range is not contiguous.
    ''' </summary>
    enuSuccess = 0

    'Servers 
    enuErrorServerBusy = -1
    enuErrorTooManyConnections = -2
    enuErrorAlreadyConnected = -3
    enuErrorWrongUserName = -4
    enuErrorWrongPassword = -5
    enuErrorWrongUserNamePassword = -6
    enuErrorClosedByAdmin = -7

    'Customers
    enuErrorServerNotAvailable = -8           ' Most commonly returned as a result of TCP/IP problems (for modem users this is when far end hangs up).
    enuErrorNotEntitled = -9
    enuErrorAddressChange = -10
    enuErrorNotEndOfDay = -11

    ' Common Errors
    enuErrorNotConnected = -12
    enuErrorMemoryAlloc = -13
    enuErrorNotSupported = -14
    enuErrorNotInitialized = -15
    enuErrorInvalidParam = -16
    enuErrorInvalidHostAddress = -17
    enuErrorConnRefused = -18
    enuErrorWinsock = -19
    enuErrorProxy = -20                       ' There were problems connecting to data through the proxy.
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

    ' API Installation Errors
    enuErrorAPINotInstalled = -36
    enuErrorAPIInstallationCorrupted = -37
    enuErrorAPIIncorrectVersion = -38
    enuErrorUserWorkOffline = -39
    enuErrorAPIInstallationEnforced = -40

    'Common Errors being reshuffled
    enuErrorProgramaticDisconnect = -41       'A programmatic disconnect has occured
    enuErrorBadProductId = -42                 ' OLEAPI product that does not match built-in value (hard coded error)
    enuErrorSlaveRetryingConnection = -43     ' OLEAPI was disconnected from server and started retrying the connection
    enuErrorDisconnectedFromStreamingServer = -44 ' OLEAPI was disconnected from streaming server
    enuErrorDisconnectedFromHistoryServer = -45 ' OLEAPI was disconnected from History server
    enuErrorStreamingServerConnection = -46   ' OLEAPI was disconnected from streaming server because of connection problem
    enuErrorHistoryServerConnection = -47     ' OLEAPI was disconnected from history server because of connection problem
    enuErrorStreamingServerCRC = -48          ' OLEAPI was disconnected from streaming server because of data error
    enuErrorHistoryServerCRC = -49            ' OLEAPI was disconnected from history server because of data error 
    enuErrorStreamingServerDropPacket = -50   ' OLEAPI was disconnected from streaming server because of dropped packet 
    enuErrorHistoryServerDropPacket = -51     ' OLEAPI was disconnected from history server because of dropped packet 
    enuErrorStreamingServerDataLen = -52      ' OLEAPI was disconnected from streaming server because of data length 
    enuErrorHistoryServerDataLen = -53        ' OLEAPI was disconnected from history server because of data length 
    enuErrorStreamingServerDropRequestOut = -54 ' OLEAPI was disconnected from streaming server because of dropped request out packet
    enuErrorHistoryServerDropRequestOut = -55 '' OLEAPI was disconnected from history server because of dropped request out packet 
    enuErrorStreamingServerDropRequestIn = -56 ' OLEAPI was disconnected from streaming server because of dropped request IN  packet
    enuErrorHistoryServerDropRequestIn = -57  ' OLEAPI was disconnected from history server because of dropped request IN packet
    enuErrorStreamingServerSlaveRetryConnection = -58 ' OLEAPI was disconnected from streaming server and retrying to connect
    enuErrorHistoryServerSlaveRetryConnection = -59 'OLEAPI was disconnected from history server and started retrying the connection 
    enuErrorStreamingServerServerFull = -60   ' OLEAPI was disconnected from streaming server because the server is full
    enuErrorHistoryServerServerFull = -70     ' OLEAPI was disconnected from history server because the server is full 
    enuErrorStreamingServerStackFull = -71    ' OLEAPI was disconnected from streaming server because the server's socket stack was full
    enuErrorHistoryServerStackFull = -72      ' OLEAPI was disconnected from history server because the server's socket stack was full
    enuErrorStreamingServerUnknown = -73      ' OLEAPI was disconnected from streaming server because of a reason unknown to OLEAPI 
    enuErrorHistoryServerUnknown = -74        'OLEAPI was disconnected from history server because of a reason unknown to OLEAPI
    enuErrorSetServerInsterestTimeout = -75
End Enum

<Guid("E8F15947-55A2-4813-88E2-DDA359C86BEC")> _
Public Enum enuEventPriority
    ' Priority Enumerations ------------------------------
    enuPriorityMin = 0
    ''' <summary>
    ''' Names share values here: 0 is both the minimum and the highest priority, and 1 is both the
    ''' maximum and the lowest. A smaller number therefore means a higher priority.
    ''' </summary>
    enuPriorityHighest = 0
    enuPriority0 = 0
    enuPriorityNone = 1
    enuPriorityLowest = 1
    enuPriorityMax = 1
End Enum

<Guid("39C59B1B-F86B-4EBE-B6BB-8FE97D5F319F")> _
Public Enum enuGraphProp
    ' New Property Enumerations for PropertyPages (non customizable)
    enuGraphPropChartZone = -9999
    enuGraphPropDataPeriod = -9998
    enuGraphPropDataCompression = -9997
    enuGraphType = -9996
    enuGraphActive = -9995
    enuGraphPoints = -9994
    enuGraphTPExchange = -9993
    enuGraphPropShowAcrossAllTimeframes = -9992
End Enum

<Guid("B0F2C1DA-F6AF-4024-B507-FB4ADD02E5F3")> _
Public Enum enuField
    ''' <summary>
    ''' Single-bit flags meant to be combined with Or and tested with And. For example, enuFieldHigh
    ''' Or enuFieldLow is 6. The next free bit is &amp;H2000000.
    ''' </summary>
    enuFieldOpen = 1        ' &H1
    enuFieldHigh = 2        ' &H2
    enuFieldLow = 4         ' &H4
    enuFieldLast = 8        ' &H8
    enuFieldPrevClose = 16  ' &H10
    enuFieldBid = 32        ' &H20
    enuFieldAsk = 64        ' &H40
    enuFieldVolume = 128    ' &H80
    enuFieldOpenInt = 256   ' &H100
    enuFieldTradeSize = 512 ' &H200
    enuFieldBidSize = 1024  ' &H400
    enuFieldAskSize = 2048  ' &H800
    enuFieldBidExchange = 4096      ' &H1000
    enuFieldAskExchange = 8192      ' &H2000
    enuFieldTradeTime = 16384       ' &H4000
    enuField52WeekHigh = 32768      ' &H8000
    enuField52WeekLow = 65536       ' &H10000
    enuFieldNet = 131072            ' &H20000
    enuFieldNetPct = 262144         ' &H40000
    enuFieldBidIndicator = 524288   ' &H80000
    enuFieldSymbolType = 1048576    ' &H100000
    enuFieldExLast = 2097152        ' &H200000
    enuFieldClose = 4194304         ' &H400000
    enuFieldBidTime = 8388608       ' &H800000
    enuFieldAskTime = 16777216      ' &H1000000
    ''' <summary>
    ''' Every bit except the sign bit is set, including bits no member uses. Masking with it keeps
    ''' every defined field.
    ''' </summary>
    enuFieldAll = &H7FFFFFFF
End Enum

<Guid("20E84944-577C-4294-9D11-A0B920B5AC3A")> _
Public Enum enuFLColumnClass
    enucolumnClassNone = 0 ' not used for db now
    enuColumnClassVisual = 1
    enuColumnClassProfile = 2
    enuColumnClassDatabase = 3
    enuColumnClassIntraday = 4
    enuColumnClassMTSignal = 5
End Enum

<Guid("49EFCD02-8791-408F-A251-473099316E0E")> _
Public Enum enuFLGrid
    ''' <summary>
    ''' Powers of two so grids can be combined into one mask. For example, GRID_FOCUS Or GRID_WATCH
    ''' is 17.
    ''' </summary>
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32
End Enum

<Guid("79790463-7B47-4120-97AA-82059D06AD96")> _
Public Enum enuFieldType
    enuFieldTypeString = 0
    enuFieldTypeDate = 1
    enuFieldTypeBoolean = 2
    enuFieldTypeLong = 3
    enuFieldTypeSingle = 4
    enuFieldTypeDouble = 5
    enuFieldTypeBinary = 6
End Enum

<Guid("CD260310-73A8-44A3-9F74-AD839B53CFC1")> _
Public Enum enuFillStyle
    enuFillStyleTransparent = 1
    enuFillStyleOpaque = 2
End Enum


Public Enum enuFilledPriceType
    ''' <summary>
    ''' A variable left at its default of 0 reads as FilledWithClose.
    ''' </summary>
    FilledWithClose = 0
    FilledWithOpen = 1
    FilledWithStop = 2
    FilledWithLimit = 3
End Enum

<Guid("FA26AB5F-FD1A-4BB0-8AD2-6BC4522A01AD")> _
Public Enum enuFulcrumProp
    ''' <summary>
    ''' Members after this one have no explicit value and count up by one, so
    ''' enuLinePropTradingCushionColor is 201 and enuLinePropEndTBO is 228. Inserting or reordering
    ''' a member shifts every later value, so new members belong at the end.
    ''' </summary>
    enuLinePropTradingCushionWidth = 200
    enuLinePropTradingCushionColor
    enuLinePropTradingCushionStyle
    enuLinePropFulcrumCushionWidth
    enuLinePropFulcrumCushionColor
    enuLinePropFulcrumCushionStyle
    enuLinePropFulcrumWidth
    enuLinePropFulcrumColor
    enuLinePropFulcrumStyle
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropDateMid
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropPriceMid
    enuLinePropTag
    enuLinePropTradingCushion
    enuLinePropFulcrumCushion
    enuLinePropTradingCushionUnit
    enuLinePropFulcrumCushionUnit
    enuLinePropTradingCushionActive
    enuLinePropFulcrumCushionActive
    enuLinePropATRPeriods
    enuLinePropTradeCondition
    enuLinePropDateActivated
    enuLinePropDateExpired
    enuLinePropExpired
    enuLinePropEditingTradingParams
    enuLinePropEndTBO 'Time boundry - Time from OnTarget() to being dropped
End Enum

<Guid("E398C242-EFF9-4CC2-B328-5A6EA4CC602A")> _
Public Enum enuGlobalCurrencyIndicator
    ''' <summary>
    ''' No explicit values, so these are 0 to 3 in order. enuInvalid is 0, which is what an
    ''' unassigned variable holds.
    ''' </summary>
    enuInvalid
    enuGlobalCurrencyBase
    enuGlobalCurrencyCounter
    enuGlobalCurrencyNotPresent
End Enum

<Guid("2F9526CA-0A70-4DD3-9F1A-919E837BBE2E")> _
Public Enum enuGraphType
    ''' <summary>
    ''' These numbers differ from enuDrawCommand: Fibonacci retracement is 7 there and 12 here.
    ''' Converting between the two needs a mapping, not a cast.
    ''' </summary>
    enuGraphTypeOther = 0
    enuGraphTypeText = 1
    enuGraphTypeLine = 2
    enuGraphTypeSegment = 3   'for segment 
    enuGraphTypeRay = 4
    enuGraphTypeSupport = 5
    enuGraphTypeSystem = 6  ' used for daily/earning/dividend calendar no longer supported
    enuGraphTypeEights = 7  'this one is empty
    enuGraphTypeAlert = 8
    enuGraphTypeSignalsArray = 9
    enuGraphTypeSignal = 10
    enuGraphTypeZigZag = 11     'not implemented
    enuGraphTypeFibonacciRetracement = 12
    enuGraphTypeRewardRisk = 13
    enuGraphTypePatternAssistant = 14
    enuGraphTypeChart = 15
    enuGraphTypeEquityCurve = 16
    enuGraphTypeFulcrum = 17
    enuGraphTypeStrategyFinderCurve = 18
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

<Guid("5EAA7EFF-B741-4585-A697-E7E29C4DB14A")> _
Public Enum enuGroupVotingMethod
    enuMajority = 1
    enuAll = 2
    enuPercentage = 3
End Enum

<Guid("910485E6-7456-45E0-8BCF-DCBD5E6A1697")> _
Public Enum enuHigherTimeframesMethod
    ''' <summary>
    ''' enuInvalid is 0, which is what an unassigned variable holds.
    ''' </summary>
    enuInvalid = 0
    enuAlign = 1
    enuUsePreviousBar = 2
    enuUseCurrentBar = 3
End Enum

<Guid("A5341202-1517-43DA-B08F-108FC1966B3A")> _
Public Enum enuImportType
    ''' <summary>
    ''' The three valid types take 0, 1 and 2, so NUMBER_IMPORT_TYPES is 3 and counts them. New
    ''' types go before it so the count stays right.
    ''' </summary>
    enuImportInvalid = -1
    enuImportTypeExcel
    enuImportTypeMDB
    enuImportTypeText
    NUMBER_IMPORT_TYPES
End Enum

<Guid("6E64A7A4-94B2-4232-85EE-E8969E6D2D53")> _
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

<Guid("E8EC4D95-FF2D-4CDD-90D3-FEEE7FF83A31")> _
Public Enum enuKeyMasks
    ''' <summary>
    ''' Separate bits so modifiers combine. Shift plus Ctrl is 3, and all three together are 7.
    ''' </summary>
    enuShiftMask = 1
    enuCtrlMask = 2
    enuAltMask = 4
End Enum

<Guid("772E644F-A846-4B41-8FA8-2ECBAB428690")> _
Public Enum enuLineFlags As Short
    ''' <summary>
    ''' The backing type is Short, so any new value must fit in -32768 to 32767.
    ''' </summary>
    B = 22 ' &H16 'B is Fulcrum
    BF = 38 ' &H26 ' BF is Fibonacci retracement
End Enum

<Guid("E686E1EE-894E-4DFE-99DF-A0C059C420A4")> _
Public Enum enuLineStyle
    ' Solid/Dash/Dot Line Property Descriptors ----------------------------
    enuLineStyleFirst = 0
    ''' <summary>
    ''' enuLineStyleFirst and enuLineStyleLast alias the first and last styles and bound the range 0
    ''' to 4. A new style needs enuLineStyleLast moved.
    ''' </summary>
    enuLineStyleSolid = 0          ' -------- (Normal Solid)
    enuLineStyleDash = 1           ' -----    (Dash)
    enuLineStyleDot = 2            ' .......  (Dot)
    enuLineStyleDashDot = 3        ' _._._._  (DashDot)
    enuLineStyleDashDotDot = 4     ' _.._.._  (DashDotDot)
    enuLineStyleLast = 4
End Enum

<Guid("7AE69838-224A-4652-B549-E76E04E83F9D")> _
Public Enum enuListRunOptions
    enuCurrentList = 1
    enuAllListsInProfile = 2
End Enum

<Guid("2741C52E-569A-4583-AB41-F0B72380D6C1")> _
Public Enum enuLockType
    enuLockSymbolCurrent = 0
    enuLockSymbolSector = 1
    enuLockSymbolGroup = 2
    enuLockSymbolSubGroup = 3
    enuLockSymbolIndex = 4
    enuLockSymbolSymbol = 5
End Enum
