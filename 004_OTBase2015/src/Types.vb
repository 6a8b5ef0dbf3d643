' Declares the enumerations and value-type records that the program's modules share and pass
' across COM. They cover chart fields, menu commands, drawing tools, graph properties, error
' codes, broker data and import sources, plus structures for back-test statistics, trade
' throttling, commissions, strategy listings, symbol snapshots and chart scales. None of the code
' runs; callers fill and read these shapes. Every type except enuFilledPriceType has a fixed Guid
' attribute, so its COM identity stays the same from one build to the next. Two structures also
' mark their string and Boolean fields for BSTR and VARIANT_BOOL marshaling.
Option Explicit On

Imports System.Runtime.InteropServices

#Region "Enumerations"

' *** begin of snippet: "derived enumerations" ***
<Guid("AEEE11C0-04D9-4B0F-A3E6-B08C5D0519FE")> _
Public Enum enuLineFlags As Short
    ''' <summary>
    ''' The underlying type is Short, so a value of this enum takes two bytes and any variable
    ''' receiving it must fit Int16; B and BF are the only members, and a zero value matches
    ''' neither.
    ''' </summary>
    B = 22
    BF = 38
End Enum


#End Region

''' <summary>
''' Fields declared with Dim inside a Structure are Public, so every caller can read and write each
''' statistic directly; a new instance starts with zeros, a Nothing array and Date.MinValue for the
''' end date.
''' </summary>
<Guid("69F83008-B156-4FAC-9F1C-5F2ADF3B35F2")> _
Public Structure TypeSysStats
    ''' <summary>
    ''' A dynamic array with no bounds stays Nothing until some caller sizes it with ReDim, so
    ''' readers must check it before indexing.
    ''' </summary>
    Dim resParm() As Single
    Dim nl As Integer ' nl=number of long  signals
    Dim pl As Integer 'policy long signals
    Dim lpp As Single ' profit per long trade

    Dim ns As Integer 'number of short signals
    Dim ps As Integer 'policy short trades
    Dim spp As Single 'profit per short trade
    ''' <summary>
    ''' Each Single field here holds about seven significant digits, so large net or APR totals lose
    ''' their low digits.
    ''' </summary>
    Dim fNet As Single
    Dim fAPR As Single
    Dim nDaysInMarket As Integer
    Dim fAvgPerTrade As Single

    ''' <summary>
    ''' Typed Short while the related rate beside it is Single, so the hit rate is kept as a whole
    ''' number no larger than 32767.
    ''' </summary>
    Dim nHitRate As Short
    Dim nSigRate As Single
    ''' <summary>
    ''' Left unset, this reads as Date.MinValue, which callers can treat as "no back-test end
    ''' recorded".
    ''' </summary>
    Dim dBTEndDate As Date
End Structure

#Region "OmniTicker System Stats"
''' <summary>
''' Holds one throttled order's state: where it goes, what symbol and bar size it uses, how much to
''' trade, the choke stop with its last update time, and the funds and margin it needs; fields are
''' Public and start at zero, Nothing or False.
''' </summary>
<Guid("CDFEBE44-CEEC-40DE-B897-3D9F9BA31963")> _
Public Structure TypeThrottleTrade
    Dim sBroker As String
    Dim sAccount As String
    ''' <summary>
    ''' The types tSymbol and enuPeriodicity are not declared here, so the structure depends on the
    ''' modules that define them.
    ''' </summary>
    Dim oSymbol As tSymbol
    Dim nPeriodicity As enuPeriodicity
    ''' <summary>
    ''' Int16 is the same type as the Short used elsewhere in this file, so the compression value
    ''' must stay within -32768 to 32767.
    ''' </summary>
    Dim nCompression As Int16
    Dim sThrottleID As String
    Dim nQuantity As Integer
    Dim dLastPrice As Double
    Dim bLong As Boolean
    Dim dChokeStop As Double
    Dim dChokeUpdate As Date
    Dim dFundsNeeded As Double
    Dim dMargin As Double
    Dim bTrade As Boolean
End Structure

''' <summary>
''' Because enuCalculationMethodNet is 0, a freshly declared instance already selects the Net method
''' until a caller sets the field.
''' </summary>
<Guid("FB444450-9060-4319-913A-6C062C24606D")> _
Public Structure TypeTradeCommissions
    Dim nCalculationMethod As enuCalculationMethod
    Dim fSlippage As Single
    Dim fEntryCommission As Single
    Dim fExitCommission As Single
End Structure

<Guid("46AAA82B-CC76-4A14-AEB0-9ABA08EEDBEC")> _
Public Structure TypeStrategyRecord
    <MarshalAs(UnmanagedType.BStr)> Dim sName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sType As String
    <MarshalAs(UnmanagedType.VariantBool)> Dim bMechanicalExits As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Dim bNonOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Dim bDynOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Dim bUsesOptions As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Dim bRunOnServer As Boolean
    ''' <summary>
    ''' Last-run time and run status are strings, not Date or enum values, so their format is up to
    ''' whoever writes them.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Dim sLastRun As String
    <MarshalAs(UnmanagedType.BStr)> Dim sRunStatus As String
    <MarshalAs(UnmanagedType.BStr)> Dim sTimeframe As String
End Structure

<Guid("64F0FBC1-0B9E-462C-8B4D-A6AFD655AF2F")> _
Public Structure TypeSymbolInfo
    <MarshalAs(UnmanagedType.BStr)> Dim sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Dim sExchange As String
    Dim nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Dim sName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sIndex As String
    ''' <summary>
    ''' The trailing remark says this field holds the industry name, even though the field is called
    ''' sector.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Dim sSector As String ' Industry Name
    <MarshalAs(UnmanagedType.BStr)> Dim sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Dim sSubGroup As String
    Dim dStartDate As Date
    Dim dEndDate As Date
    Dim fOpen As Single
    Dim fhigh As Single
    Dim fLow As Single
    Dim fClose As Single
    ''' <summary>
    ''' Volume is a Single here, not an integer, so very large volumes keep only about seven
    ''' significant digits.
    ''' </summary>
    Dim fVOlume As Single
    Dim fPrevClose As Single
End Structure
#End Region

''' <summary>
''' Zero means no training, so an unset field of this type asks for none.
''' </summary>
<Guid("8932CC12-C612-4134-8FCB-E4AA698B205C")> _
Public Enum enuAITrain
    enuAITrainNone = 0
    enuAITrainResumeTraining = 1
    enuAITrainFull = 2
End Enum

<Guid("091A487F-7812-4563-BD89-8D98F29B3089")> _
Public Enum enuAllocationMode
    enuDefineSingleSymbolAllocation = 0
    enuDefineBuyingPower = 1
End Enum

''' <summary>
''' Values start at 1, so a default zero field of this type matches neither basket kind.
''' </summary>
<Guid("755ECD45-D5EB-470B-B918-A81E1F9DEC12")> _
Public Enum enuBasketType
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual = 2
End Enum

<Guid("B0DBC1DA-8CAC-4698-8599-368A60D615EF")> _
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
    ''' <summary>
    ''' BarEnds shares the value 33 with LastField, so a loop ending at LastField includes BarEnds
    ''' as its last field.
    ''' </summary>
    enuChartFieldBarEnds = 33
    ''' <summary>
    ''' As an alias of 33, converting the value 33 to text gives whichever of the two names the
    ''' runtime picks, not reliably this one.
    ''' </summary>
    enuChartFieldLastField = 33        ' Dummy end used only for internal looping, NOT to be used in code
End Enum

<Guid("E3DE0067-EC33-4197-ABF8-45D92FE22E6C")> _
Public Enum enuChartColorScheme
    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal = 2
    enuChartColorSchemeGrey = 3
    enuChartColorSchemeReversed = 4
    enuChartColorSchemeClasssicOT = 5
    enuChartColorSchemeBlackWhite = 6
    enuChartColorLast = 6
End Enum

<Guid("E33B7337-FD9B-4700-8577-1B97B3886D1D")> _
Public Enum enuChartSpeed
    enuAnalyzeEntireChart = 1
    enuVoteLineOnly = 2
    enuCacheSignals = 3
    enuFocusListSignalOnly = 4
End Enum

<Guid("084331FA-712F-4B69-94C0-7731A28F289C")> _
Public Enum enuChartType
    enuChartTypeBar = 0
    enuChartTypeCandle = 1
    enuChartTypeLine = 2
    enuChartTypeAuto = 3
End Enum

#Region "Enumeration for Application (Menu) Command Ids"
<Guid("D4CB2C63-105E-4FC5-914C-E28CD250FD81")> _
Public Enum enuCommandId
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
End Enum
<Guid("652321A9-B1B1-4D68-A79F-F92D65044DDA")> _
Public Enum enuCommissionReference
    enuShareContract = 1
    enuTrade = 2
End Enum
#End Region

<Guid("F9C5E802-A4D6-4B60-A52F-0139F0D1A3AD")> _
Public Enum enuGroupVotingMethod
    enuMajority = 1
    enuAll = 2
    enuPercentage = 3
End Enum

#Region "Enumeration for Error Codes"
' Starting with -26 (Source:tgErrorCodes)
<Guid("946D695A-E0A4-43F9-AB26-31C124D20441")> _
Public Enum enuErrorCode
    ''' <summary>
    ''' Zero is success and every error is negative, so callers can test for failure with a value
    ''' below zero.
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
    ' Starting with -28 (Taken from OTFeedErro.h)
    enuErrorAccountViolation = -28
    enuErrorBadResponse = -29
    enuErrorBadData = -30
    enuErrorFatal = -31
    enuErrorComponentNotRegistered = -32
    'Error codes -28 to -39 correspond to corresponding Server Login Errors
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
    ' Server & serve connection messages one it gets down to half hour slave
    enuErrorDisconnectedFromStreamingServer = -44
    enuErrorDisconnectedFromHistoryServer = -45
    'Disconnection recoverable errors. Not needed yet but can be useful for debugging
    enuErrorStreamingServerConnection = -46
    enuErrorHistoryServerConnection = -47       'This does not matter since we are not checking it anyway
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
    'The following is the recoverable errors that need slave retry rely on master
    enuErrorStreamingServerSlaveRetryConnection = -58
    enuErrorHistoryServerSlaveRetryConnection = -59
    ''' <summary>
    ''' The numbering jumps from -60 to -70, so no member has a value from -61 to -69, and a cast
    ''' from one of those yields an unnamed value.
    ''' </summary>
    enuErrorStreamingServerServerFull = -60 'tgHistoryServer full,    please retry later
    enuErrorHistoryServerServerFull = -70 'tgHistoryServer full,    please retry later
    'The following is only used for Zip files (Winsocket dependent files) 
    enuErrorStreamingServerStackFull = -71
    enuErrorHistoryServerStackFull = -72
    'Error code for unknown issue/problem
    enuErrorStreamingServerUnknown = -73
    enuErrorHistoryServerUnknown = -74
    'this is only trigger by server when we oversubscribe interest to OT only ( not Peercast or Orion) lower layer
    enuErrorSetServerInsterestTimeout = -75
End Enum
#End Region

<Guid("8EC34727-2AB1-4261-8BB5-9457F53D3B7D")> _
Public Enum enuEventPriority
    enuPriorityMin = 0
    enuPriorityHighest = 0
    enuPriority0 = 0
    enuPriorityNone = 1
    enuPriorityLowest = 1
    enuPriorityMax = 1
End Enum

<Guid("65435D16-5066-49F4-8F11-0DCAF88AB3C8")> _
Public Enum enuDataChangedType
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged = 2
    enuRTData_ReduceBarsPC = 3
    enuRTData_StatusChanged = 4
    enuRTData_StatusChangedPC = 5
End Enum

#Region "Enumerations for DataPeriod"
' Enumerations for DataPeriod
<Guid("7FA2EA9C-F27E-4D8E-84B2-DE54BF73A4FD")> _
Public Enum enuDPCalculationType
    ''' <summary>
    ''' The kinds run from 1 to 12 with no gaps; zero matches none.
    ''' </summary>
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

<Guid("BA68BF5C-5694-47EE-8841-9D71554FC8B0")> _
Public Enum enuDPConfirmation
    ''' <summary>
    ''' TimeFrame is 0, so an unset confirmation field means confirmation by timeframe.
    ''' </summary>
    enuDPConfirmationTimeFrame = 0
    enuDPConfirmationIndex = 1
    enuDPConfirmationSector = 2
    enuDPConfirmationGroup = 3
    enuDPConfirmationSubGroup = 4
End Enum
#End Region

<Guid("3AC3BBCD-9DF5-4368-90F2-1A83D29CAE47")> _
Public Enum enuDirection
    ''' <summary>
    ''' Down is 0, so an unset direction reads as down.
    ''' </summary>
    enuDirectionDown = 0
    enuDirectionUp = 1
End Enum

#Region "Enumerations for Drawing Commands"

' Enumerations for Drawing Commands
<Guid("A26BF268-B208-434E-9E4C-F6391BDBFA4C")> _
Public Enum enuDrawCommand
    ''' <summary>
    ''' These values run from 0 to 35 like enuGraphType, but the names do not line up number for
    ''' number; for example 19 is a regression channel here and a pitchfork there, and 26 is an arc
    ''' here but a rectangle there, so a draw command cannot be cast straight to a graph type.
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
    enuDrawSineWave = 35
End Enum
#End Region


' Fulcrum Line Properties

<Guid("AE909855-71FC-41A2-9107-CEFC0DFCC058")> _
Public Enum enuGraphProp
    'Server Graphs, not edited by the user
    enuGraphPropChartZone = -9999
    enuGraphPropDataPeriod = -9998
    enuGraphPropDataCompression = -9997
    'Server Graphs, could be edited by the user
    'User Editable Graphs
    enuGraphType = -9996
    enuGraphActive = -9995
    enuGraphPoints = -9994
    enuGraphTPExchange = -9993
    ' new for ox 12.4
    enuGraphPropShowAcrossAllTimeframes = -9992
End Enum

<Guid("FA0B4197-2AB9-4654-AA8B-B70684A4BE99")> _
Public Enum enuGraphType
    ''' <summary>
    ''' Other is 0, so an unset graph type falls into the catch-all kind.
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

<Guid("F327B51F-5C13-4114-A745-3873ED8D1CED")> _
Public Enum enuCalculationMethod
    enuCalculationMethodNet = 0
    enuCalculationMethodPercent = 1
End Enum

<Guid("DE052D44-ADBB-47E6-896E-57A57462DB27")> _
Public Enum enuCalculationType
    enuCalculationTypeHitRate = 0
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit = 3
    enuCalculationTypeAvgPerTrade = 4
End Enum

#Region "Enumerations for Brokerage System"
'=============================================================
'    Brokerage interface related


<Guid("9112CB3F-7354-4C01-87BF-BE61C85322EF")> _
Public Enum enuBrokerService
    ''' <summary>
    ''' All is 2 and is a separate value, not the other two combined, so callers compare for
    ''' equality instead of testing bits.
    ''' </summary>
    enuBrokerServiceOrder = 0
    enuBrokerServicePrices = 1
    enuBrokerServiceAll = 2
End Enum

#End Region

#Region "Threshold enums"

#End Region

#Region "Enumerations for Lines & Drawing Properties"
<Guid("6CB4212E-6BD5-40C1-AD00-926FCA0B619C")> _
Public Enum enuFulcrumProp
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
#End Region

#Region "Enumeration for ""PriceCycle Chart"" Selection"
#End Region

#Region "Enumeration for ""Profile Map"" selection"
#End Region

<Guid("27F3445C-47CA-47F8-B356-D590E8FBC189")> _
Public Enum enuListRunOptions
    enuCurrentList = 1
    enuAllListsInProfile = 2
End Enum

#Region "Enumerations for Stock Symbols"
<Guid("BABAAA59-5976-45FC-9297-3BC7E7652284")> _
Public Enum enuAnalyzedStrategies
    enuNone = 0
    enuAll = 1
    enuSpecified = 2
End Enum
#End Region

#Region "New Focus list Datagrid"


<Guid("A526252E-91AD-436B-AB31-4988D5FCC308")> _
Public Enum enuFillStyle
    enuFillStyleTransparent = 1
    enuFillStyleOpaque = 2
End Enum

<Guid("2054F37E-333C-48D2-9F26-4888EB36D895")> _
Public Enum enuBoxStyle
    ''' <summary>
    ''' Both is 3, which equals Simple (1) plus X (2), so the style values can also be read as two
    ''' combinable bits.
    ''' </summary>
    enuBoxStyleNone = 0
    enuBoxStyleSimple = 1
    enuBoxStyleX = 2
    enuBoxStyleBoth = 3
End Enum

<Guid("05801521-ED02-4B84-82D0-00D0A8D4277D")> _
Public Enum enuBarPos
    enuBarPosLeft = 0
    enuBarPosMiddle = 1
    enuBarPosRight = 2
End Enum


#End Region

#Region "Enumerations for Field Statistics"
' Field Statistics Enumerations

<Guid("412F12BE-DBD0-4230-AFEC-2382D423686B")> _
Public Enum enuFieldType
    ''' <summary>
    ''' Seven type codes run from 0 to 6; String is 0 and is the default for an unset field.
    ''' </summary>
    enuFieldTypeString = 0
    enuFieldTypeDate = 1
    enuFieldTypeBoolean = 2
    enuFieldTypeLong = 3
    enuFieldTypeSingle = 4
    enuFieldTypeDouble = 5
    enuFieldTypeBinary = 6
End Enum
#End Region

#Region "User Scale object"
<Guid("F5679394-1F55-4C2E-B51C-30288E027B2E")> _
Public Structure TypeUserScale
    Dim tDevScale As tScale 'user default scale
    Dim tUserScale As tScale 'user forced scale
    Dim bUsed As Boolean
    Dim bLogScale As Boolean
    Dim nChartZone As enuPCDChartZone
    Dim bUseThisScale As Boolean
End Structure
#End Region



#Region "Enumerations for Flash Module"
<Guid("8F0F7CCD-CF04-4F90-9BBF-E9EAF3DBA19A")> _
Public Enum enuFLGrid
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32
End Enum

<Guid("74E95315-8294-4F02-A453-586C2E1B531C")> _
Public Enum enuImportType
    ''' <summary>
    ''' Invalid sits outside the 0-based range of real import types.
    ''' </summary>
    enuImportInvalid = -1
    enuImportTypeExcel = 0
    enuImportTypeMDB = 1
    enuImportTypeText = 2
    ''' <summary>
    ''' With no initializer this takes the previous value plus one, 3, which equals the count of
    ''' real import types 0, 1 and 2, so it works as an array size or loop bound.
    ''' </summary>
    NUMBER_IMPORT_TYPES
End Enum

#End Region

<Guid("E6C549A5-EF15-4B8E-A478-F60BD530B7F6")> _
Public Enum enuIndicatorType
    ''' <summary>
    ''' Unknown is 0, so an unset indicator type reads as unknown.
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

<Guid("111CF8B2-96AE-4671-B10E-6EB606256819")> _
Public Enum enuBrokerHistory
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold = 2
    enuBrokerHistoryCashDividend = 3
    enuBrokerHistoryCredit = 4
    enuBrokerHistoryMargin = 5
    enuBrokerHistoryOrderFlowRebate = 6
    enuBrokerHistoryOther = 7
End Enum

<Guid("78005C4F-10B1-4A3F-8774-82252E375F3E")> _
Public Enum enuHigherTimeframesMethod
    ''' <summary>
    ''' Invalid is 0, so a method that is never set reads as invalid, not as any alignment rule; the
    ''' same name in enuGlobalCurrencyIndicator is a separate member.
    ''' </summary>
    enuInvalid = 0
    enuAlign = 1
    enuUsePreviousBar = 2
    enuUseCurrentBar = 3
End Enum

<Guid("96126B74-E887-4AD0-A2B5-018B9C6AE8F4")> _
Public Enum enuBadTicksFilter
    enuNone = 1
    enuDefault = 2
    enuVT7 = 3
    enuOT2008 = 4
End Enum

<Guid("2196E32B-D440-44E3-86CE-310FC18A0CCC")> _
Public Enum enuAccountValues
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

<Guid("8491D84A-6112-40C4-837D-9DEBEFE24BE0")> _
Public Enum enuKeyMasks
    enuShiftMask = 1
    enuCtrlMask = 2
    enuAltMask = 4
End Enum



<Guid("9222CF2C-572E-4B7D-951D-2508A2CB6673")> _
Public Enum enuLineStyle
    ''' <summary>
    ''' First and Last repeat 0 and 4 as loop bounds, so a loop from enuLineStyleFirst to
    ''' enuLineStyleLast visits all five styles.
    ''' </summary>
    enuLineStyleFirst = 0
    enuLineStyleSolid = 0
    enuLineStyleDash = 1
    enuLineStyleDot = 2
    enuLineStyleDashDot = 3
    enuLineStyleDashDotDot = 4
    enuLineStyleLast = 4
End Enum
<Guid("EB6A41C1-CC98-49BB-A60F-B57CACF4540A")> _
Public Enum enuGlobalCurrencyIndicator
    ''' <summary>
    ''' Zero is Invalid, so an indicator that is never set does not claim base or counter currency.
    ''' </summary>
    enuInvalid = 0
    enuGlobalCurrencyBase = 1
    enuGlobalCurrencyCounter = 2
    enuGlobalCurrencyNotPresent = 3
End Enum

<Guid("6085D14F-2AE4-408F-A0B4-FC27F5FE9B96")> _
Public Enum enuLockType
    ''' <summary>
    ''' Current is 0, so an unset lock type locks on the current symbol.
    ''' </summary>
    enuLockSymbolCurrent = 0
    enuLockSymbolSector = 1
    enuLockSymbolGroup = 2
    enuLockSymbolSubGroup = 3
    enuLockSymbolIndex = 4
    enuLockSymbolSymbol = 5
End Enum

<Guid("0860D84E-32E7-42CF-AB92-31DC68A365E6")> _
Public Enum enuDeleteData
    enuDeleteNRecords = 0
    enuDeletePastDate = 1
    enuDeleteAll = 2
End Enum

#Region "Enumerations for Maintenance"
#End Region
#Region "Enumerations for Revision Control from Development"

#End Region

#Region "Enumeration for E-mail Settings"
#End Region

#Region "Enumerations for Patterns"
#End Region

#Region "Enumeration for Drawing option"



#End Region

#Region "Enumerations for Orders"

#End Region

#Region "Enumeration of Transaction Types"
#End Region

#Region "Enumeration of Commission Schedules"
#End Region

#Region "Enumerations for Pattern Assistant drawing"

''' <summary>
''' Unlike the other enumerations in this file, this one has no Guid attribute; its fill kinds run
''' from 0 to 3, with close as the default.
''' </summary>
Public Enum enuFilledPriceType
    FilledWithClose = 0
    FilledWithOpen = 1
    FilledWithStop = 2
    FilledWithLimit = 3
End Enum
#End Region

<Guid("E407735F-6CF6-4F84-88F2-5315E78DDCCB")> _
Public Enum enuFLColumnClass
    enucolumnClassNone = 0
    enuColumnClassVisual
    enuColumnClassProfile
    enuColumnClassDatabase
    enuColumnClassIntraday
    enuColumnClassMTSignal
    enuColumnClassOmniVest
End Enum
<Guid("C354EB8B-EFB1-4AB4-8CA8-58640CB2DA1E")> _
Public Enum enuField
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
    enuFieldBidTime = 8388608 ' Added for OX 11
    enuFieldAskTime = 16777216 ' Added for OX 11
    ''' <summary>
    ''' 2147483647 is Int32.MaxValue, with all 31 low bits set, so it contains every field bit
    ''' defined above and any bits added later below the sign bit.
    ''' </summary>
    enuFieldAll = 2147483647
End Enum

#Region "Enumerations for Strategies"
#End Region
