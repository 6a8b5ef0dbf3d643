' Declares the shared structures and enumerations passed between parts of the program and across
' COM interop: symbol records, trading statistics, commission and scale settings, and code lists
' for errors, chart fields, commands, drawing and modes. Every type carries a fixed Guid
' attribute, so changing a Guid or a member value alters what compiled interop clients see.
' Members without explicit values take the previous member's value plus one, and a list with no
' values starts at 0. Several enums reuse member names such as enuNone and enuAll with different
' values, so references must include the enum name.
Imports System.Runtime.InteropServices

''' <summary>
''' Sequential layout makes the field order below the unmanaged memory order, so inserting, removing
''' or reordering fields changes the layout that interop callers see. Each string field is marshaled
''' as a COM BSTR.
''' </summary>
<Guid("6A24DF29-70F1-42B8-AF27-01D8A71B2CA2"), _
 StructLayout(LayoutKind.Sequential)> Public Structure TypeSymbolInfo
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
    ''' <summary>
    ''' Volume and prices are Single, with about seven significant digits, so a volume of 123456789
    ''' is stored as 123456792.
    ''' </summary>
    Public fVOlume As Single
    Public fPrevClose As Single
End Structure

''' <summary>
''' The layout is sequential here as well, so the mix of Short and Single fields and their order
''' make up the interop layout.
''' </summary>
<Guid("1AA560AD-2482-4194-8288-5C11D900663C"), _
 StructLayout(LayoutKind.Sequential)> Public Structure TypeSysStats
    ''' <summary>
    ''' resParm is a dynamic array with no declared size, so it is Nothing until something assigns
    ''' it and must be checked before indexing.
    ''' </summary>
    Public resParm() As Single
    ''' <summary>
    ''' nl, pl, ns, ps, nDaysInMarket and nHitRate are 16-bit Short fields limited to -32768 through
    ''' 32767. By default, Visual Basic arithmetic that goes past 32767 raises an OverflowException
    ''' when the result is stored back.
    ''' </summary>
    Public nl As Short
    Public pl As Short
    Public lpp As Single
    Public ns As Short
    Public ps As Short
    Public spp As Single
    Public fNet As Single
    Public fAPR As Single
    Public nDaysInMarket As Short
    Public fAvgPerTrade As Single
    Public nHitRate As Short
    ''' <summary>
    ''' nSigRate is declared Single, unlike the Short nHitRate above it, so it holds fractional
    ''' values despite its n prefix.
    ''' </summary>
    Public nSigRate As Single
End Structure

<Guid("F83728CC-AC9C-4D7F-A3EF-DFC030665CE3")> _
Public Enum enuCalculationMethod
    enuCalculationMethodNet = 0
    enuCalculationMethodPercent = 1
End Enum

''' <summary>
''' TypeTradeCommissions has no StructLayout attribute, but Visual Basic structures default to
''' sequential layout, so field order still matters for interop.
''' </summary>
<Guid("F2A5F317-7B8B-4FD7-87BD-0E451AFAFB17")> _
    Public Structure TypeTradeCommissions
    ''' <summary>
    ''' Holds an enuCalculationMethod code, 0 for Net or 1 for Percent, so a zero-initialized
    ''' structure starts as Net.
    ''' </summary>
    Public nCalculationMethod As enuCalculationMethod
    Public fSlippage As Single
    Public fEntryCommission As Single
    Public fExitCommission As Single
End Structure

<Guid("1E3C378D-78FF-4435-A711-200D87018749")> _
Public Enum enuAllocationMode
    enuDefineSingleSymbolAllocation = 0
    enuDefineBuyingPower = 1
End Enum

<Guid("F4639CFE-3ED7-4935-9BB0-F31189BCB5E4")> _
Public Enum enuChartType
    enuChartTypeBar = 0
    enuChartTypeCandle
    enuChartTypeLine
    enuChartTypeAuto
End Enum

<Guid("9809D2D7-027E-4D01-BD25-81CB7EFC84D6")> _
Public Enum enuChartColorScheme
    ''' <summary>
    ''' Codes start at 1, so a zero-initialized variable of this type matches no named scheme.
    ''' </summary>
    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal
    enuChartColorSchemeGrey
    enuChartColorSchemeReversed
    enuChartColorSchemeClasssicOT
    enuChartColorSchemeBlackWhite
    ''' <summary>
    ''' An alias for the last scheme with value 6, so a loop from enuChartColorSchemeCustom to
    ''' enuChartColorLast visits 1 through 6. A scheme added after BlackWhite needs this alias moved
    ''' to it.
    ''' </summary>
    enuChartColorLast = enuChartColorSchemeBlackWhite
End Enum

''' <summary>
''' Pairs two scales of the same type with flags and a chart zone. Boolean fields start as False in
''' a new instance.
''' </summary>
<Guid("30408424-0DFC-407A-8AB7-E7641C4187DB")> _
Public Structure TypeUserScale
    Public tDevScale As tScale
    Public tUserScale As tScale
    Public bUsed As Boolean
    Public bLogScale As Boolean
    Public nChartZone As enuPCDChartZone
    Public bUseThisScale As Boolean
End Structure

<Guid("0AFA8A77-090C-423E-A0E3-DDF0AB9793B1")> _
Public Enum enuDeleteData
    enuDeleteNRecords = 0
    enuDeletePastDate = 1
    enuDeleteAll = 2
End Enum

''' <summary>
''' Success is 0 and every failure code is negative, so any result below zero marks a failure. Every
''' code is written out explicitly.
''' </summary>
<Guid("93A98B96-EC8A-4841-8C50-4C45F15C1BF5")> _
Public Enum enuErrorCode
    'From OTSvr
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

    'client errors
    enuErrorLoginCancelledByUser = -25
    enuErrorInvalidProgID = -26
    enuErrorUnknown = -27
    enuErrorAccountViolation = -28
    enuErrorBadResponse = -29
    enuErrorBadData = -30
    enuErrorFatal = -31
    enuErrorComponentNotRegistered = -32

    '2008 Error codes
    enuErrorPasswordLockedTooManyLoginFailures = -33        'client account has been locked. User has tried to log in too many times with an incorrect password
    enuErrorPasswordExpired = -34                           'client password has expired (>30 days)
    enuErrorAccessDenied = -35                              'host denied permission to connect

    'API Install
    enuErrorAPINotInstalled = -36
    enuErrorAPIInstallationCorrupted = -37
    enuErrorAPIIncorrectVersion = -38
    enuErrorUserWorkOffline = -39
    enuErrorAPIInstallationEnforced = -40

    'disconnect
    enuErrorProgramaticDisconnect = -41

    enuErrorBadProductId = -42 'bad API install

    enuErrorSlaveRetryingConnection = -43                   'Slave is retrying a connection or the master server has disconnected from the history server, disconnectinng clients while the slave attempts to re-connected

    enuErrorDisconnectedFromStreamingServer = -44           'Streaming Slave server has disconnected from the history Master server, disconnectinng clients while the slave attempts to re-connected
    enuErrorDisconnectedFromHistoryServer = -45             'Slave streaming client has disconnected from the master history server, disconnectinng clients while the slave attempts to re-connect
    enuErrorStreamingServerConnection = -46                 'Streaming Slave server connection explicitly closed by the master since the slave was taking too long to store the messages sent. Or actual network error
    enuErrorHistoryServerConnection = -47                   'Slave streaming client connection explicitly closed by the Master History Server because the streaming client took too long to consume the messages sent or via socket error
    enuErrorStreamingServerCRC = -48                        'bad CRC on data packet sent from the client to the master streaming server (on upstream connection)
    enuErrorHistoryServerCRC = -49                          'bad CRC on data packet sent from the streaming client to the master history server (on downstream connection)
    enuErrorStreamingServerDropPacket = -50                 'bad on the data packet sent by the client to the master streaming server (on upstream connection)
    enuErrorHistoryServerDropPacket = -51                   'bad on the data packet sent from the master streaming server to the master history server (on upstream connection)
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
    ''' The value jumps from -60 to -70 here, so no member uses -61 through -69 and code must not
    ''' assume the error codes are contiguous.
    ''' </summary>
    enuErrorHistoryServerServerFull = -70
    enuErrorStreamingServerStackFull = -71
    enuErrorHistoryServerStackFull = -72
    enuErrorStreamingServerUnknown = -73
    enuErrorHistoryServerUnknown = -74
    enuErrorSetServerInsterestTimeout = -75
End Enum


<Guid("711C7209-6516-4FDC-AB45-1C3020A054CB")> _
Public Enum enuFillStyle
    enuFillStyleTransparent = 1 ' (* This is the default. *)
    ''' <summary>
    ''' Follows Transparent and takes the value 2.
    ''' </summary>
    enuFillStyleOpaque
End Enum

<Guid("3F100A70-50DD-4B23-8E7F-5ADD9FA8E616")> _
Public Enum enuImportType
    ''' <summary>
    ''' -1 lies outside the 0-based range of valid import types.
    ''' </summary>
    enuImportInvalid = -1
    enuImportTypeExcel = 0
    enuImportTypeMDB
    enuImportTypeText
    ''' <summary>
    ''' Not an import type but a count: it follows the three valid types at 0, 1 and 2 and takes 3,
    ''' so it works as an exclusive upper bound only while new types are added above it.
    ''' </summary>
    NUMBER_IMPORT_TYPES
End Enum

<Guid("1042E47D-AD8A-4AA3-B86F-0AE8278E5C1C")> _
Public Enum enuLineStyle
    ''' <summary>
    ''' enuLineStyleFirst and enuLineStyleSolid share 0, and enuLineStyleLast repeats 4, so a loop
    ''' from First to Last covers the five styles 0 through 4. Turning 0 or 4 back into a name may
    ''' return either alias.
    ''' </summary>
    enuLineStyleFirst = 0
    enuLineStyleSolid = 0
    enuLineStyleDash = 1
    enuLineStyleDot = 2
    enuLineStyleDashDot = 3
    enuLineStyleDashDotDot = 4
    enuLineStyleLast = 4
End Enum

<Guid("150E0EAA-55D4-40a1-9D18-189FC56E4A96")> _
Public Enum enuMoneyZoneUnit
    enuMoneyZoneUnitNone = 0
    enuMoneyZoneUnitTicksPerIncrement
    enuMoneyZoneUnitPointsPerIncrement
    enuMoneyZoneUnitIncrements
End Enum

<Guid("21B956DE-A341-4373-9380-8435E09F05D2")> _
Public Enum enuMoneyZoneHistorical
    enuHistorical = 0
    enuCurrent
    ''' <summary>
    ''' enuAll is 2 here, while the enuAll member of enuAnalyzedStrategies is 1.
    ''' </summary>
    enuAll
End Enum

<Guid("B5019E82-65CE-4A99-BAB2-55E50C8926E2")> _
Public Enum enuCommissionReference
    ''' <summary>
    ''' Starts at 1, so enuTrade is 2.
    ''' </summary>
    enuShareContract = 1
    enuTrade
End Enum

<Guid("08DE32B0-9C85-4C6E-A121-96D6FE419B15")> _
Public Enum enuDPConfirmation
    enuDPConfirmationTimeFrame = 0
    enuDPConfirmationIndex
    enuDPConfirmationSector
    enuDPConfirmationGroup
    enuDPConfirmationSubGroup
End Enum

<Guid("F30520FE-0806-46DD-83B7-6D147FDBF3E4")> _
Public Enum enuFieldType
    ''' <summary>
    ''' The values run from String at 0 to Binary at 6 in declaration order, so inserting a member
    ''' in the middle renumbers every later one.
    ''' </summary>
    enuFieldTypeString = 0
    enuFieldTypeDate
    enuFieldTypeBoolean
    enuFieldTypeLong
    enuFieldTypeSingle
    enuFieldTypeDouble
    enuFieldTypeBinary
End Enum

<Guid("DE0A0273-98FA-4CCE-B8B6-E6B63D8F4A10")> _
Public Enum enuLockType
    ''' <summary>
    ''' The values run from 0 for enuLockSymbolCurrent to 5 for enuLockSymbolSymbol, in declaration
    ''' order.
    ''' </summary>
    enuLockSymbolCurrent = 0
    enuLockSymbolSector
    enuLockSymbolGroup
    enuLockSymbolSubGroup
    enuLockSymbolIndex
    enuLockSymbolSymbol
End Enum

<Guid("4621C594-01F6-4E27-BEF9-1F878E6C1941")> _
Public Enum enuFulcrumProp
    ''' <summary>
    ''' Every code is explicit and the list runs without gaps from 200 to 228, giving 29 members.
    ''' </summary>
    enuLinePropTradingCushionWidth = 200
    enuLinePropTradingCushionColor = 201
    enuLinePropTradingCushionStyle = 202
    enuLinePropFulcrumCushionWidth = 203
    enuLinePropFulcrumCushionColor = 204
    enuLinePropFulcrumCushionStyle = 205
    enuLinePropFulcrumWidth = 206
    enuLinePropFulcrumColor = 207
    enuLinePropFulcrumStyle = 208
    enuLinePropDate1 = 209
    enuLinePropDate2 = 210
    enuLinePropDateMid = 211
    enuLinePropPrice1 = 212
    enuLinePropPrice2 = 213
    enuLinePropPriceMid = 214
    enuLinePropTag = 215
    enuLinePropTradingCushion = 216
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
End Enum

<Guid("4B14F367-4A4C-49CA-A0DD-78A12A775423")> _
Public Enum enuDataChangedType
    ''' <summary>
    ''' Starts at 1, so the five codes are 1 through 5.
    ''' </summary>
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged
    enuRTData_ReduceBarsPC
    enuRTData_StatusChanged
    enuRTData_StatusChangedPC
End Enum

<Guid("CB5DE452-D6BE-429A-9A1D-7B7B40528456")> _
Public Enum enuCalculationType
    ''' <summary>
    ''' Every value is explicit and 1 is skipped, so HitRate is 0 and APR is 2, and no member has
    ''' the value 1.
    ''' </summary>
    enuCalculationTypeHitRate = 0
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit = 3
    enuCalculationTypeAvgPerTrade = 4
End Enum

<Guid("7E02028D-C82D-41F2-A7E8-E8E8A55BAA64")> _
Public Enum enuDPCalculationType
    ''' <summary>
    ''' Starts at 1, so enuDPCalculationOptionPLCurve ends the list at 10.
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
End Enum

<Guid("5BDC10D6-D5A0-453D-8A56-383678C59345")> _
Public Enum enuBarPos
    ''' <summary>
    ''' No member has an explicit value, so they are 0, 1 and 2, and a zero-initialized variable is
    ''' enuBarPosLeft.
    ''' </summary>
    enuBarPosLeft
    enuBarPosMiddle
    enuBarPosRight
End Enum

<Guid("0254DF4F-D391-4289-A430-2095E0635F51")> _
Public Enum enuBoxStyle
    enuBoxStyleNone = 0
    enuBoxStyleSimple
    enuBoxStyleX
    ''' <summary>
    ''' Both is 3, which equals enuBoxStyleSimple Or enuBoxStyleX (1 Or 2) as a number.
    ''' </summary>
    enuBoxStyleBoth
End Enum

<Guid("8B4BF7B3-08EA-48EA-BFA0-F33BEEECD1C9")> _
Public Enum enuGroupVotingMethod
    ''' <summary>
    ''' Majority is 1, and the unassigned members follow as 2 and 3.
    ''' </summary>
    enuMajority = 1
    enuAll
    enuPercentage
End Enum

<Guid("7C6383BF-EE04-40A6-8EE3-C1AE05B16FE5")> _
Public Enum enuAITrain
    enuAITrainNone = 0
    enuAITrainResumeTraining = 1
    enuAITrainFull = 2
End Enum

<Guid("4E4740B5-E873-4C4A-990C-61967E3E775B")> _
Public Enum enuAccountValues
    ''' <summary>
    ''' Every value is explicit, and the list runs from 1 to 19 without gaps.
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

<Guid("CDCCD8F0-DE83-43c2-9474-8ECFF163EE39")> _
Public Enum enuBadTicksFilter
    ''' <summary>
    ''' Here enuNone is 1 and enuDefault is 2. Other enums use enuNone for 0 and enuDefault for 0,
    ''' so these names must always be qualified by their enum.
    ''' </summary>
    enuNone = 1
    enuDefault = 2
    enuVT7 = 3
    enuOT2008 = 4
End Enum

<Guid("D067FCEB-A7F7-4B4A-B825-48B59952F13A")> _
Public Enum enuBasketType
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual = 2
End Enum

<Guid("3B42A543-2102-4613-A3B6-A653933D7970")> _
Public Enum enuBrokerHistory
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold = 2
    enuBrokerHistoryCashDividend = 3
    enuBrokerHistoryCredit = 4
    enuBrokerHistoryMargin = 5
    enuBrokerHistoryOrderFlowRebate = 6
    enuBrokerHistoryOther = 7
End Enum

<Guid("E1A9404B-6D23-4C60-92AE-63427E1C6356")> _
Public Enum enuChartField
    ''' <summary>
    ''' enuChartFieldNone is -1, outside the 0-based range. enuChartFieldLastField repeats 32, the
    ''' value of enuChartFieldClose, so a loop from 0 to LastField visits 33 fields.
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
    enuChartFieldLastField = 32
End Enum

<Guid("8FAC9348-C928-4ABE-A7D8-9C2C86FBA1AA")> _
Public Enum enuCommandId
    ''' <summary>
    ''' Every value is explicit, and the list runs from 0 to 44 without gaps.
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
    enuFL_ConfigureFL = 24
    enuUpdatePortfolio = 25
    enuTrainNeuralNetwork = 26
    enuFLResort = 27
    enuRunPortfolioSimulation = 28
    enuCallFreeKeepGetReferences = 29
    enuFL_SetQuickChart = 30
    enuMDI_PrintReports = 31
    enuCalculateGroupStatistics = 32
    enuSaveMapAs = 33
    enuTimeframesToVote = 34
    enuOpenMap = 35
    enuNewMap = 36
    enuImportSymbols = 37
    enuConnectToDatafeed = 38
    enuDisconnectFromDatafeed = 39
    enuOpenHandle = 40
    enuCloseHandle = 41
    enuRequestData = 42
    enuInitializeRealTime = 43
    enuRolloverContracts = 44
End Enum

<Guid("79D35CAC-9439-414F-AF76-3D546EF1EA41")> _
Public Enum enuDrawCommand
    ''' <summary>
    ''' The values run from 0 to 34 like enuGraphType, but the members map differently (enuDrawText
    ''' is 9 while enuGraphTypeText is 1), so a draw command cannot be cast straight to a graph
    ''' type.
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
End Enum

<Guid("7FD4BEFC-4AD7-4EAE-ABF2-91ECCE883001")> _
Public Enum enuFLGrid
    ''' <summary>
    ''' Each grid value is its own bit from 1 to 32, so combined masks fall in 0 through 63; for
    ''' example, GRID_FOCUS Or GRID_WATCH gives 17.
    ''' </summary>
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32
End Enum

<Guid("8CC5BB02-E4EF-4B09-8856-2DE0916DC7E6")> _
Public Enum enuField
    ''' <summary>
    ''' Each field is a distinct bit from 1 up to 16777216, so fields combine with Or: enuFieldOpen
    ''' Or enuFieldLast gives 9.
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
    ''' 2147483647 sets all 31 non-sign bits, so And with any single field flag returns that flag
    ''' unchanged.
    ''' </summary>
    enuFieldAll = 2147483647
End Enum

<Guid("ACB8302F-6EA9-4141-9027-314CE7CFCCF7")> _
Public Enum enuGlobalCurrencyIndicator
    ''' <summary>
    ''' enuInvalid is 0, so a zero-initialized variable of this type reads as invalid.
    ''' </summary>
    enuInvalid = 0
    enuGlobalCurrencyBase = 1
    enuGlobalCurrencyCounter = 2
    enuGlobalCurrencyNotPresent = 3
End Enum

<Guid("F7F6319A-08A3-4F68-AF2B-859810C76729")> _
Public Enum enuIndicatorType
    ''' <summary>
    ''' Unknown is 0, and the explicit kinds run up to 8 without gaps.
    ''' </summary>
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

<Guid("62E17FBB-A434-48C9-B04F-AAC47D37D407")> _
Public Enum enuListRunOptions
    enuCurrentList = 1
    enuAllListsInProfile = 2
End Enum

<Guid("04FF7B9C-A3B3-4D81-8D61-03E4EB91FED0")> _
Public Enum enuMode
    ''' <summary>
    ''' Every value is explicit, running from 0 to 11, so a zero-initialized mode is STARTUP_MODE.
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
    HOT_STRATEGY_FINDER_MODE = 11
End Enum
