Imports System.Runtime.InteropServices

''' <summary>
''' The members run from 0 through 12 (enuGraphPoints) and fit the 16-bit Short base.
''' </summary>
<Guid("2CC62D4D-28E6-43EA-95CE-B24EB4282DB2")> Public Enum enuOutRangeProp As Short
  enuLinePropStyle = 0
  enuLinePropWidth
  enuLinePropColor
  enuLinePropDate1
  enuLinePropDate2
  enuLinePropPrice1
  enuLinePropPrice2
  enuLinePropPriceR1
  enuLinePropPriceR2
  enuLinePropTag
  enuLinePropAlert
  enuLinePropAlertEnabled
  enuGraphPoints
End Enum

<Guid("179CB551-8AE4-4F4F-9AF3-18BB7D7431C3")> Public Enum enuDPCalculationType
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

<Guid("D6BFED89-2772-443C-8111-D6CFAA76E627")> Public Enum enuGraphType
  ''' <summary>
  ''' The members are numbered implicitly from 0 through 36 (enuGraphTypeTradePlotManager).
  ''' Inserting one renumbers all later types and changes what existing values mean to COM clients,
  ''' so add new types at the end.
  ''' </summary>
  enuGraphTypeOther = 0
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
  enuGraphTypeChart
  enuGraphTypeEquityCurve
  enuGraphTypeFulcrum
  enuGraphTypeStrategyFinderCurve
  enuGraphTypePitchfork
  enuGraphTypeRegressionChannel
  enuGraphTypeFibonacciArc
  enuGraphTypeGannFan
  enuGraphTypeTironeLevels
  enuGraphTypeCycleLines
  enuGraphTypeFibonacciExt
  enuGraphTypeRectangle
  enuGraphTypeEllipse
  enuGraphTypeArc
  enuGraphTypeParallelLines
  enuGraphTypeArrow
  enuGraphTypeVLine
  enuGraphTypeTarget
  enuGraphTypeInsideRange
  enuGraphTypeOutsideRange
  enuGraphTypeSineWave
  enuGraphTypeTradePlotManager
End Enum

<Guid("3E2AAA99-9CDA-4E74-99A0-1A2EF716D79D")> Public Enum enuLineStyle
  ''' <summary>
  ''' enuLineStyleFirst and enuLineStyleLast alias Solid (0) and DashDotDot (4) to bound loops over
  ''' the five styles. A new style after 4 needs enuLineStyleLast moved to it.
  ''' </summary>
  enuLineStyleFirst = 0
  enuLineStyleSolid = 0
  enuLineStyleDash = 1
  enuLineStyleDot = 2
  enuLineStyleDashDot = 3
  enuLineStyleDashDotDot = 4
  enuLineStyleLast = 4
End Enum

'**NOTE: If direction is up , the start point(Date1 and Price1 or Date2 and Price 2) is the bottom of the line
'****** ;if direction is down, the start point is the top of the line.
<Guid("3A35D0B1-E742-4641-8655-D0D5F4498E4A")> Public Enum enuDirection
  enuDirectionDown = 0
  enuDirectionUp = 1
End Enum

<Guid("E4700EA6-A2CA-4771-9641-106C09E96A52")> Public Enum enuErrorCode
  ''' <summary>
  ''' Success is 0 and every failure is negative, so a value below zero means failure. The values
  ''' are explicit and shared with COM clients, so never renumber them.
  ''' </summary>
  enuSuccess = 0

  ' The following error codes are returned from VTNG.ActiveX

  ' Connection and Login related errors:
  enuErrorServerBusy = -1                ' The VTNG servers are busy - try again later
  enuErrorTooManyConnections = -2        ' Too many connections from one installation
  enuErrorAlreadyConnected = -3          ' This installation is already connected
  enuErrorWrongUserName = -4             ' Wrong user name
  enuErrorWrongPassword = -5             ' Wrong password
  enuErrorWrongUserNamePassword = -6     ' Wrong user name and password
  enuErrorClosedByAdmin = -7             ' This installation was closed by an administrator
  enuErrorServerNotAvailable = -8        ' No VTNG servers are available
  enuErrorNotEntitled = -9               ' User is not entitled to use VTNG
  enuErrorAddressChange = -10            ' No VTNG servers exist at this address
  enuErrorNotEndOfDay = -11              ' The VTNG servers are not available in End Of Day mode
  enuErrorNotConnected = -12             ' VTNG.ActiveX is not connected to the VTNG servers
  enuErrorMemoryAlloc = -13              ' The VTNG servers can't allocate sufficient memory
  enuErrorNotSupported = -14             ' This function is not supported by VTNG.ActiveX
  enuErrorNotInitialized = -15           ' VTNG.ActiveX is not initialized yet
  enuErrorInvalidParam = -16             ' Invalid parameter
  enuErrorInvalidHostAddress = -17       ' Invalid host name / address
  enuErrorConnRefused = -18              ' The VTNG servers have refused the connection attempt - try again later
  enuErrorWinsock = -19                  ' Windows socket error. Check that you have a connection to the internet
  enuErrorProxy = -20                    ' There is a problem with the proxy server communication
  enuErrorServerClosed = -21             ' The VTNG connection was closed
  enuErrorTooManySymbols = -22           ' Too many symbols have been requested
  enuErrorInvalidSymbol = -23            ' The symbol requested is not valid
  enuErrorConnectTimeout = -24           ' The connection attempt took to long - try again later
  enuErrorLoginCancelledByUser = -25     ' The user decided not to login
  enuErrorInvalidProgID = -26            ' Invalid VTNG.ActiveX ProgID
  enuErrorUnknown = -27                  ' Unkown error ?!
  enuErrorAccountViolation = -28         ' The password was incorrect. The account was deactivated
  enuErrorBadResponse = -29              ' Invalid communication between VTNG and the servers
  enuErrorBadData = -30                  ' Invalid communication between VTNG and the servers
  enuErrorFatal = -31                    ' Fatal error in VTNG - see the log file
  enuErrorComponentNotRegistered = -32   ' Trying to access a component that hasn't been registered
  enuErrorPasswordLockedTooManyLoginFailures = -33   ' Password locked because of multiple failures
  enuErrorPasswordExpired = -34          ' Password expired
  enuErrorAccessDenied = -35             ' Access denied - you don't have sufficient permissions to access data
  enuErrorAPINotInstalled = -36          ' Either the API or its hotfix is not installed
  enuErrorAPIInstallationCorrupted = -37       ' Registry information about MVTNG aplugin is corrupted Please contact eSignal for installation instructions
  enuErrorAPIIncorrectVersion = -38      ' Your API version does not match the optimum version required in the app.ini
  enuErrorUserWorkOffline = -39           ' User is working is working offline, and trying to establish connection to the server
  enuErrorAPIInstallationEnforced = -40  ' APi is not installed, and Admin has configured the Data Provider in central app.ini edit with the default value of AutomaticApiDownload=enforced. Refer to ICSv6 help for details on how to disable this
  enuErrorProgramaticDisconnect = -41    ' The environment status has changed, Data provider receives order to disconnect
  enuErrorBadProductId = -42             ' Customer is using outdated or invalid AppGroup Id
  enuErrorSlaveRetryingConnection = -43  'Slave is retrying connect to the Master
  enuErrorDisconnectedFromStreamingServer = -44 'disconnected from steaming server
  enuErrorDisconnectedFromHistoryServer = -45 'disconnected from history server
  enuErrorStreamingServerConnection = -46 'disconnected from streaming server due to connection to the server is lost.
  enuErrorHistoryServerConnection = -47 'disconnected from History server due to connection to the server is lost.
  enuErrorStreamingServerCRC = -48 'disconnected from streaming server due to CRC error
  enuErrorHistoryServerCRC = -49 'disconnected from history server due to CRC error
  enuErrorStreamingServerDropPacket = -50 'disconnected from streaming server due to drop packet
  enuErrorHistoryServerDropPacket = -51 'disconnected from history server due to drop packet.
  enuErrorStreamingServerDataLen = -52 'disconnected from streaming server due to invalid data length.
  enuErrorHistoryServerDataLen = -53 'disconnected from history server due to invalid data length.
  enuErrorStreamingServerDropRequestOut = -54 'disconnected from streaming server due to drop request out.
  enuErrorHistoryServerDropRequestOut = -55 'disconnected from history server due to drop request out.
  enuErrorStreamingServerDropRequestIn = -56 'disconnected from streaming server due to drop request in.
  enuErrorHistoryServerDropRequestIn = -57 'disconnected from history server due to drop request in.
  enuErrorStreamingServerSlaveRetryConnection = -58 'disconnected from streaming server, slave is attempting to reconnect to streaming server
  enuErrorHistoryServerSlaveRetryConnection = -59 'disconnected from history server, slave is attempting to reconnect to history server
  ''' <summary>
  ''' The codes jump from -60 to -70, and no member uses -61 through -69. Do not assume the codes
  ''' are consecutive.
  ''' </summary>
  enuErrorStreamingServerServerFull = -60
  enuErrorHistoryServerServerFull = -70
  enuErrorStreamingServerStackFull = -71
  enuErrorHistoryServerStackFull = -72
  enuErrorStreamingServerUnknown = -73
  enuErrorHistoryServerUnknown = -74
  enuErrorSetServerInsterestTimeout = -75
End Enum

<Guid("7DA8C018-6954-4923-986A-57F6B7D5195B")> Public Enum enuEventPriority
  ''' <summary>
  ''' There are only two distinct values. 0 is both the minimum and the highest priority, and 1 is
  ''' both the maximum and the lowest, so a smaller number means a higher priority.
  ''' </summary>
  enuPriorityMin = 0
  enuPriorityHighest = 0
  enuPriority0 = 0
  enuPriorityNone = 1
  enuPriorityLowest = 1
  enuPriorityMax = 1
End Enum

<Guid("A3E4FCD9-1B94-4898-B163-7746A3A95D1B")> Public Enum enuLeverageMode
  ''' <summary>
  ''' This enuInvalid is -1, while enuGlobalCurrencyIndicator, enuHigherTimeframesMethod and others
  ''' use 0 for enuInvalid, so qualify these names by enum.
  ''' </summary>
  enuInvalid = -1
  enuNotSet = 0
  enuIncreaseNumberOfTrades = 1
  enuIncreaseTradeSize = 2
End Enum

<Guid("78729185-4DFB-46E9-9E34-3F7A4C542ADE")> Public Enum enuNeuralNetworkPass
  enuAnalyze = 0
  enuCollectDataInitialize = 1
  enuCollectData = 2
  enuCollectDataFinalize = 3
  enuTrain = 4
  enuTrainPerSymbol = 5
  enuReplaceInputs = 6
End Enum

<Guid("D8742608-C875-4C59-AB80-6551069D3915")> Public Enum enuFLGrid
  ''' <summary>
  ''' Each value is a single bit, so grids combine with Or, for example GRID_FOCUS Or GRID_WATCH =
  ''' 17.
  ''' </summary>
  GRID_FOCUS = 1
  GRID_EASY = 2
  GRID_USER = 4
  GRID_WORDEN = 8
  GRID_WATCH = 16
  GRID_GROUP = 32
End Enum

<Guid("F483EFD1-13DB-42C7-B629-4B09009937B9")> Public Enum enuCysaTroField
  enuNotSet = 0
  enuInScan = 1
  enuOutOfScan = 2
  enuHalted = 3
  enuOutOfScanSystemTime = 4
End Enum

<Guid("A3A6FB6F-E8FE-4F7D-B2A8-73459EE37412")> Public Enum enuGroupVotingMethod
  enuMajority = 1
  enuAll = 2
  enuPercentage = 3
End Enum

<Guid("9552C651-B844-45D7-8485-CB1FC2290E83")> Public Enum enuFLColumnClass
  enucolumnClassNone = 0
  enuColumnClassVisual = 1
  enuColumnClassProfile = 2
  enuColumnClassDatabase = 3
  enuColumnClassIntraday = 4
  enuColumnClassMTSignal = 5
  enuColumnClassOmniVest = 6
  enuColumnClassCysaTro = 7
End Enum

<Guid("DCF753D4-97FF-49DD-9585-0DA643B26F8B")> Public Enum enuKeyMasks
  ''' <summary>
  ''' Each mask is a single bit. Shift plus Ctrl is 3, and all three keys together are 7.
  ''' </summary>
  enuShiftMask = 1
  enuCtrlMask = 2
  enuAltMask = 4
End Enum

<Guid("BC9B144B-81C8-47C3-BB62-7D58E7CB8DC1")> Public Enum enuImportType
  enuImportInvalid = -1
  enuImportTypeExcel = 0
  enuImportTypeMDB
  enuImportTypeText
  ''' <summary>
  ''' With enuImportInvalid at -1, NUMBER_IMPORT_TYPES comes out as 3, the count of valid types 0
  ''' through 2. New types must go above it to keep the count right.
  ''' </summary>
  NUMBER_IMPORT_TYPES
End Enum

<Guid("40E383F3-5868-4B11-A01A-9897CA3EC9E9")> Public Enum enuDeleteData
  enuDeleteNRecords = 0
  enuDeletePastDate = 1
  enuDeleteAll = 2
End Enum

<Guid("8445D0D5-CFCD-4A1B-A260-658545F4CA6F")> Public Enum enuMode
  STARTUP_MODE = 0
  REAL_MODE
  LAB_MODE
  GAME_MODE
  AUTO_MODE
  WELCOME_MODE
  MARKET_MODE
  SIGNALS_MODE
  TRADES_MODE
  ''' <summary>
  ''' Removing this member would shift SIMULATION_MODE from 10 to 9 and HOT_STRATEGY_FINDER_MODE
  ''' from 11 to 10.
  ''' </summary>
  REMOTE_MODE_OBSOLETE
  SIMULATION_MODE
  HOT_STRATEGY_FINDER_MODE
End Enum

<Guid("28CB8F92-752B-4642-A486-61C8F4039724")> Public Enum enuOrderTimeFrame
  ''' <summary>
  ''' Numbering starts at 1, so a variable left at its default of 0 holds no named time frame.
  ''' </summary>
  enuOrderTimeFrameGoodForDay = 1
  enuOrderTimeFrameGoodTillCancelled
  enuOrderTimeFrameGoodForDayAfterHours
  enuOrderTimeFrameGoodTillCancelledAfterHours
  enuOrderTimeFrameImmediateOrCancel
End Enum

<Guid("0E2B2373-0093-4B25-9B30-090B828281EC")> Public Enum enuOrderTransactions
  enuOrderTransactionsBuy = 1
  enuOrderTransactionsSell = 2
  enuOrderTransactionsSellShort = 3
  enuOrderTransactionsCover = 4
  enuOrderTransactionsNone = 5
  enuOrderTransactionsInLong = 6
End Enum

<Guid("4CE7AAEA-B90F-4B53-9F7D-2BD253841746")> Public Enum enuDataChangedType
  enuRTData_SeizeDPUsage = 1
  enuRTData_DPChanged = 2
  enuRTData_ReduceBarsPC = 3
  enuRTData_StatusChanged = 4
  enuRTData_StatusChangedPC = 5
End Enum
  
<Guid("B6CF44B0-741A-4A51-808D-2BC6A919568B")> Public Enum enuGraphProp
  ''' <summary>
  ''' The members after this one count up from -9999, so DataPeriod is -9998 and
  ''' ShowAcrossAllTimeframes is -9992. Inserting a member shifts the ones after it. This
  ''' enuGraphPoints is -9994, while enuOutRangeProp.enuGraphPoints is 12, so always qualify it by
  ''' enum name.
  ''' </summary>
  enuGraphPropChartZone = -9999
  enuGraphPropDataPeriod    'Graph object holds this in array spaceholds, not to be confused with Gtaph.Prop()
  enuGraphPropDataCompression 'Graph object holds this in array spaceholds, not to be confused with Gtaph.Prop()
  enuGraphType  'Graph object holds this in array spaceholds, not to be confused with Gtaph.Prop()
  enuGraphActive  'Graph object holds this in array spaceholds, not to be confused with Gtaph.Prop()
  enuGraphPoints  'Graph object holds this in array spaceholds, not to be confused with Gtaph.Prop()
  enuGraphTPExchange  'TP graph object holds this in array spaceholds, not to be confused with Gtaph.Prop()
  enuGraphPropShowAcrossAllTimeframes 'Graph object holds this in array spaceholds, not to be confused with Gtaph.Prop()
End Enum

<Guid("4EBBDB90-0585-4EEF-A0A3-73BFAC5DF62A")> Public Enum enuPCDChartZone
  enuChartZoneNone = -1
  enuChartZoneSystemPlot = -2
  enuChartZonePricePlot = 1 'Price Plot
  enuChartZonePriceScale
  enuChartZoneVolumePlot
  enuChartZoneVolumeScale
  enuChartZoneStops
  ''' <summary>
  ''' enuNumPlotAreas is both a count and the base for the members after it. Plot1 is 17 through
  ''' Plot16 at 32, then PlotScale1 is 33 through PlotScale16 at 48, so PlotScale n = Plot n + 16.
  ''' Changing 16 renumbers every later zone. No member uses values 6 through 15.
  ''' </summary>
  enuNumPlotAreas = 16
  enuChartZonePlot1
  enuChartZonePlot2
  enuChartZonePlot3
  enuChartZonePlot4
  enuChartZonePlot5
  enuChartZonePlot6
  enuChartZonePlot7
  enuChartZonePlot8
  enuChartZonePlot9
  enuChartZonePlot10
  enuChartZonePlot11
  enuChartZonePlot12
  enuChartZonePlot13
  enuChartZonePlot14
  enuChartZonePlot15
  enuChartZonePlot16
  enuChartZonePlotScale1
  enuChartZonePlotScale2
  enuChartZonePlotScale3
  enuChartZonePlotScale4
  enuChartZonePlotScale5
  enuChartZonePlotScale6
  enuChartZonePlotScale7
  enuChartZonePlotScale8
  enuChartZonePlotScale9
  enuChartZonePlotScale10
  enuChartZonePlotScale11
  enuChartZonePlotScale12
  enuChartZonePlotScale13
  enuChartZonePlotScale14
  enuChartZonePlotScale15
  enuChartZonePlotScale16
  enuChartZoneFibST
  enuChartZoneFibMT
  enuChartZoneFibLT
  enuChartZoneChevron
End Enum

<Guid("FEC0810C-1866-4FF5-9190-9DA9ECA69FE7")> Public Enum enuOptimizationGoal
  enuEndingEquity = 0
  enuMaxAvgAnnualROI_AvgAnnualMDD = 1
  enuMaxTotalReturn_MDD = 2
End Enum

<Guid("D79BD314-A179-4C7B-8629-44EC4C6724E0")> Public Enum enuGlobalCurrencyIndicator
  enuInvalid = 0
  enuGlobalCurrencyBase = 1
  enuGlobalCurrencyCounter = 2
  enuGlobalCurrencyNotPresent = 3
End Enum

<Guid("2D45BE8F-980A-4AAD-B28A-FA223487EA01")> Public Enum enuField
  enuFieldOpen = &H1
  enuFieldHigh = &H2
  enuFieldLow = &H4
  enuFieldLast = &H8
  enuFieldPrevClose = &H10
  enuFieldBid = &H20
  enuFieldAsk = &H40
  enuFieldVolume = &H80
  enuFieldOpenInt = &H100
  enuFieldTradeSize = &H200
  enuFieldBidSize = &H400
  enuFieldAskSize = &H800
  enuFieldBidExchange = &H1000
  enuFieldAskExchange = &H2000
  enuFieldTradeTime = &H4000
  enuField52WeekHigh = &H8000
  enuField52WeekLow = &H10000
  enuFieldNet = &H20000
  enuFieldNetPct = &H40000
  enuFieldBidIndicator = &H80000
  enuFieldSymbolType = &H100000
  enuFieldExLast = &H200000
  enuFieldClose = &H400000
  enuFieldBidTime = &H800000
  enuFieldAskTime = &H1000000
  ''' <summary>
  ''' &amp;H7FFFFFFF sets all 31 non-sign bits. It covers every field up to enuFieldAskTime (bit 24)
  ''' and any field added up to bit 30. Fields combine with Or, for example Bid Or Ask = &amp;H60.
  ''' </summary>
  enuFieldAll = &H7FFFFFFF
End Enum

<Guid("81F3CAF8-CFFD-4041-8297-3E65348F4007")> Public Enum enuLineFlags As Short
  B = &H16s
  BF = &H26s
End Enum

' Enumeration that holds the flag values for the FieldType system property
<Guid("61FF970C-8CAF-43AF-9D67-781AFD402FDD")> Public Enum enuFieldType
  ''' <summary>
  ''' These are distinct codes 0 through 7, not single bits. enuFieldTypeDate Or enuFieldTypeBoolean
  ''' gives 3, the Long code, so compare with = rather than testing with And.
  ''' </summary>
  enuFieldTypeString = &H0
  enuFieldTypeDate = &H1
  enuFieldTypeBoolean = &H2
  enuFieldTypeLong = &H3
  enuFieldTypeSingle = &H4
  enuFieldTypeDouble = &H5
  enuFieldTypeBinary = &H6
  enuFieldTypeAutoPrune = &H7
End Enum

' Enumeration to hold possible Line Fill Style values
<Guid("AC29B1A8-EEA4-4945-B6ED-1E00F87C2661")> Public Enum enuFillStyle
  enuFillStyleTransparent = 1
  enuFillStyleOpaque = 2
End Enum

Public Enum enuFilledPriceType
  FilledWithClose = 0
  FilledWithOpen = 1
  FilledWithStop = 2
  FilledWithLimit = 3
End Enum

<Guid("ADEF736C-AE3A-493F-8666-3A2EE6E346DC")> Public Enum enuOrderModification
  enuOrderModificationSuccess = 0
  enuOrderModificationUnknownError = 1
  enuOrderModificationAlreadyExecuted = 2
  enuOrderModificationUnknownOrder = 3
End Enum

<Guid("2E2E0090-AF97-4C48-BC70-38EF3B95AF99")> Public Enum enuHigherTimeframesMethod
  enuInvalid = 0
  enuAlign = 1
  enuUsePreviousBar = 2
  enuUseCurrentBar = 3
  enuUsePreviousBarNative = 4
End Enum

'NG ListEvents Action 
<Guid("ABD2E2A4-4C74-4E05-86C7-832DC58786C0")> Public Enum enuListRunOptions
  enuCurrentList = 1
  enuAllListsInProfile = 2
End Enum
'***********************************

<Guid("AD8E8093-D2D0-45B8-8C73-C08A236382E0")> Public Enum enuLockType
  enuLockSymbolCurrent = 0
  enuLockSymbolSector = 1
  enuLockSymbolGroup = 2
  enuLockSymbolSubGroup = 3
  enuLockSymbolIndex = 4
  enuLockSymbolSymbol = 5
End Enum

<Guid("262DD476-FB3A-4C2C-9348-C0C2BDCD32B6")> Public Enum enuIndicatorType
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

'pull up show obj comp popup
<Guid("ED0CFC3B-04E4-422D-9D04-621E48B64977")> Public Enum enuDPConfirmation
  enuDPConfirmationTimeFrame = 0
  enuDPConfirmationIndex = 1
  enuDPConfirmationSector = 2
  enuDPConfirmationGroup = 3
  enuDPConfirmationSubGroup = 4
End Enum

<Guid("4870BCBF-D446-4D85-87BE-2EDEABB87227")> Public Enum enuModelingDataUpdate
  enuInvalid = 0
  enuOnFirstUse
  enuOpenProfile
  enuManual
End Enum

Public Enum enuMoneyZoneBoundaries
  enuDefault = 0
  enuWeekly = 1
  enuMonthly = 2
  enuQuartly = 3
End Enum

<Guid("8677CF3B-840E-498D-8FD8-B052073850DC")> Public Enum enuMoneyZoneHistorical
  enuHistorical = 0
  enuCurrent = 1
  enuAll = 2
End Enum

<Guid("E0F78B5E-30AC-41D2-BC32-8CCAF171F555")> Public Enum enuMoneyZoneUnit
  enuMoneyZoneUnitNone = 0
  enuMoneyZoneUnitTicksPerIncrement = 1
  enuMoneyZoneUnitPointsPerIncrement = 2
  enuMoneyZoneUnitIncrements = 3
End Enum

<Guid("E8162AE7-46A9-4C99-9A25-03BF1B6DED4F")> Public Enum enuMouseButtons
  ''' <summary>
  ''' Each button is a single bit and they combine with Or, so left plus right is 3.
  ''' </summary>
  enuLeftButton = 1
  enuRightButton = 2
  enuMiddleButton = 4
End Enum

<Guid("0F4E19E2-6184-4146-9BB6-800A5626B76E")> Public Enum enuCommissionReference
  enuShareContract = 1
  enuTrade = 2
End Enum

<Guid("9188831F-C5E5-4BF6-B805-6AD3EE885162")> Public Enum enuFundamentalHistoricalField
  enuNotSet = 0
  ''' <summary>
  ''' enuFirst shares 1 with enuBasicEPS, and enuLast resolves to enuDaysFromQReport at 24. So First
  ''' to Last spans all 24 fields and excludes enuNotSet. A new field appended at the end needs
  ''' enuLast moved to it.
  ''' </summary>
  enuFirst = 1
  enuBasicEPS = 1
  enuNetIncome
  enuOperatingIncome
  enuCashAndEquivalents
  enuFreeCashFlow
  enuNetCashFromOperatingActivities
  enuTotalDebtEquityRatio
  enuOperatingProfit
  enuOperatingIncomeBeforeDepreciation
  enuGrossMargin
  enuLTMProfitMarginFromTotalOperations
  enuEarningsDate
  enuEarningsEstimate
  enuDaysToEarnings
  enuZacksRank
  enuZacksIndustryRank
  enuEBITDAMargin
  enuWeightedSharesOutstandingDiluted
  enuSharesOutstandingQuarterlyReport
  enuTotalRevenues
  enuNetEarningsPerShareDiluted
  enuFreeCashFlowPerShare
  enuCurrentRatioQuarterlyReport
  enuDaysFromQReport
  enuLast = enuDaysFromQReport
End Enum

<Guid("FAC5BB79-31C1-4869-AA88-0E0F014927ED")> Public Enum enuOptionsSimData
  enuModeling = 1
  enuActualLast
  enuActualBidAsk
  enuMeanBidAsk
End Enum
'*************************************************

<Guid("4482DA69-E5FD-42C0-8F28-413AE7CBE54D")> Public Enum enuNSTimeZone
  ''' <summary>
  ''' enuTZFirst aliases enuTZSystem at 0 and enuTZLast aliases enuTZTonga at 74, giving 75 zones.
  ''' enuTZInvalid at -1 lies outside that range. Append new zones after Tonga and move enuTZLast to
  ''' the new last zone.
  ''' </summary>
  enuTZInvalid = -1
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
  enuTZLast = enuTZTonga
End Enum

<Guid("0DC8B724-EE66-4405-8E71-5FBFFDF54958")> Public Enum enuNTBCalcPrice
  enuInvalid = 0
  enuClose
  enuHighLow
  enuOpenHighLowClose
End Enum

<Guid("9BC1B2D3-686D-4433-81FD-3C75433AB994")> Public Enum enuOptionType
  enuUnknown = 0
  enuWeekly
  enuRegular
  enuQuarterly
  enuIntraWeek
End Enum

Public Enum enuDockableFormId
  enuInvalid
  enuPortfolio
  enuOptionChain
  enuWatchList
  enuFocusList
  enuQuickTrade
  enuMoneyZone
  enuSeasonality
  enuPairTrader
  enuOmniLanguageEditor
End Enum


<Guid("BB9C9270-6C88-463D-8A44-665D723FB433")> Public Enum enuMousePointers
  ''' <summary>
  ''' The values are explicit, so the listing order does not matter. enuCustom at 99 lies outside
  ''' the run from 0 through 15.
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

Public Enum enuMTVisionBinMethod
  enuAuto = 0
  enuEqualSize
  enuCustom
End Enum

<Guid("FE8AD93C-4785-4EAB-BDCB-DA3B5C750DB6")> Public Enum enuDrawCommand
  ''' <summary>
  ''' The values are implicit: enuDrawFulcrum is 18, the PURG_NS block runs from 19
  ''' (enuRegressionChannel) to 35 (enuDrawSineWave), and enuDrawEightsAlert is 37. They do not line
  ''' up with enuGraphType. For example, enuDrawLine is 3 while enuGraphTypeLine is 2, so convert
  ''' between the two explicitly.
  ''' </summary>
  enuDrawPointer = 0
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

  enuRegressionChannel      'PURG_NS
  enuPitchfork              'PURG_NS
  enuFibonacciArc           'PURG_NS
  enuGannFan                'PURG_NS
  enuTironeLevels           'PURG_NS
  enuDrawCycleLines         'PURG_NS
  enuDrawFibonacciExt       'PURG_NS
  enuDrawArc                'PURG_NS
  enuDrawEllipse            'PURG_NS
  enuDrawRectangle          'PURG_NS
  enuDrawParallelLines      'PURG_NS
  enuDrawVLine              'PURG_NS
  enuDrawArrow              'PURG_NS
  enuDrawTarget             'PURG_NS
  enuDrawInRange            'PURG_NS
  enuDrawOutRange           'PURG_NS
  enuDrawSineWave           'PURG_NS

  enuDrawSupResAlert
  enuDrawEightsAlert
End Enum

<Guid("2F15482E-A4CF-4106-B5EA-4C1C62C2C147")> Public Enum enuFulcrumProp
  ''' <summary>
  ''' Numbering starts at 200, which keeps these apart from the enuOutRangeProp values 0 through 12.
  ''' enuLinePropDate1 here is 209, not 3, and enuLinePropEndTBO is 228. The members are numbered
  ''' implicitly, so add new ones only at the end.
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
  enuLinePropEditingTradingParams 'Used in TradePlot Property Window
  enuLinePropEndTBO
End Enum
