' Defines the shared enumerations that the program's components pass to one another: chart types,
' error codes, field masks, drawing commands, properties, modes and broker data. Every enum except
' enuMoneyZoneBoundaries and enuFilledPriceType carries a fixed Guid attribute, so it keeps one
' identity when exposed through COM interop. Many members take implicit values that count up from
' the member before them, so a member's position fixes its number. Some enums are bit masks built
' from powers of two and combined with Or, while others are plain indices. Several enums reuse
' member names such as enuNone, enuAll, enuInvalid and enuDefault with different values, so each
' reference must name its enum.
Option Explicit On 

<System.Runtime.InteropServices.Guid("A0079815-6F94-4FA8-AA1E-A5F7D01F6841")>
Public Enum enuChartType
	enuChartTypeBar = 0
	enuChartTypeCandle = 1
	enuChartTypeLine = 2
	enuChartTypeAuto = 3
End Enum

<System.Runtime.InteropServices.Guid("93F1BC4D-5FC5-46F5-8528-B15417281CD5")>
Public Enum enuBarPos
	enuBarPosLeft = 0
	enuBarPosMiddle = 1
	enuBarPosRight = 2
End Enum

<System.Runtime.InteropServices.Guid("6436E8D0-49F9-43FD-B663-C8FDB4A97945")>
Public Enum enuChartSpeed
	''' <summary>
	''' Values start at 1, so a new enuChartSpeed variable holds 0 and matches no member until it is
	''' assigned.
	''' </summary>
	enuAnalyzeEntireChart = 1
	enuVoteLineOnly = 2
	enuCacheSignals = 3
	enuFocusListSignalOnly = 4
End Enum

<System.Runtime.InteropServices.Guid("6C957E0A-CB9D-4FB8-A982-05890F08FB43")>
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

<System.Runtime.InteropServices.Guid("ACCF5BFD-78DF-485C-ACEE-D96E13D50225")>
Public Enum enuChartColorScheme
	enuChartColorSchemeCustom = 1
	enuChartColorSchemeNormal = 2
	enuChartColorSchemeGrey = 3
	enuChartColorSchemeReversed = 4
	enuChartColorSchemeClasssicOT = 5
	enuChartColorSchemeBlackWhite = 6
    ''' <summary>
    ''' This member aliases the last scheme, so a loop from enuChartColorSchemeCustom (1) To
    ''' enuChartColorLast (6) visits all six schemes. A scheme added after BlackWhite needs this
    ''' alias moved to it, or such loops stop one short.
    ''' </summary>
    enuChartColorLast = enuChartColorSchemeBlackWhite
End Enum


<System.Runtime.InteropServices.Guid("5A82FCF6-4467-4CDB-BBAF-E9F843008AA3")>
Public Enum enuErrorCode
	' values must match DataHandle enumeration
	enuSuccess = 0
	''' <summary>
	''' Every failure code is negative and success is 0, so a result below zero marks an error
	''' whatever its code. A new code must also be negative for that test to keep working.
	''' </summary>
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
	
	''' <summary>
	''' From here the codes come in streaming-server and history-server pairs, for example -48 and
	''' -49 for the two CRC cases.
	''' </summary>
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
	enuErrorHistoryServerServerFull = -70
	enuErrorStreamingServerStackFull = -71
	enuErrorHistoryServerStackFull = -72
	enuErrorStreamingServerUnknown = -73
	enuErrorHistoryServerUnknown = -74
	enuErrorSetServerInsterestTimeout = -75
End Enum

<System.Runtime.InteropServices.Guid("C75658F8-9EF2-487B-9B1E-FC69C9527B74")>
Public Enum enuLineStyle
	''' <summary>
	''' enuLineStyleFirst and enuLineStyleLast alias Solid (0) and DashDotDot (4), so looping First
	''' To Last covers all five styles. Because two names share each of those values, Enum.ToString
	''' and Select Case cannot tell the aliases apart.
	''' </summary>
	enuLineStyleFirst = 0
	enuLineStyleSolid = 0
	enuLineStyleDash = 1
	enuLineStyleDot = 2
	enuLineStyleDashDot = 3
	enuLineStyleDashDotDot = 4
	enuLineStyleLast = 4
End Enum

<System.Runtime.InteropServices.Guid("D669B266-04C1-42E6-81DA-8D3719443F66")>
Public Enum enuLineFlags As Short
	B = 22
	BF = 38
End Enum

<System.Runtime.InteropServices.Guid("A37091EC-6AEF-4754-ACAD-514B5B103671")>
Public Enum enuFillStyle
	enuFillStyleTransparent = 1
	enuFillStyleOpaque = 2
End Enum

<System.Runtime.InteropServices.Guid("504C3796-5896-4F8F-BA6B-CD9832A61A27")>
Public Enum enuMouseButtons
	''' <summary>
	''' The buttons are powers of two, so buttons held together combine with Or: left Or right = 3.
	''' Test one button with (value And enuRightButton) &lt;&gt; 0.
	''' </summary>
	enuLeftButton = 1
	enuRightButton = 2
	enuMiddleButton = 4
End Enum

<System.Runtime.InteropServices.Guid("6D48396A-4B52-4715-A8EE-C576D2CD8821")>
Public Enum enuKeyMasks
	''' <summary>
	''' These masks work like the mouse buttons: Shift Or Ctrl = 3, and Shift Or Ctrl Or Alt = 7.
	''' </summary>
	enuShiftMask = 1
	enuCtrlMask = 2
	enuAltMask = 4
End Enum

<System.Runtime.InteropServices.Guid("7F95A2C3-0652-421C-A41D-630312B0DF2F")>
Public Enum enuDirection
	''' <summary>
	''' Down is 0, so an unassigned enuDirection reads as down.
	''' </summary>
	enuDirectionDown = 0
	enuDirectionUp = 1
End Enum

<System.Runtime.InteropServices.Guid("1BAF2594-D06D-4093-8C09-A543BF47E279")>
Public Enum enuField
	''' <summary>
	''' Each field is its own power of two, from 1 (2^0) up to 16777216 (2^24), so any set of fields
	''' fits in one Integer mask. For example, Open Or High Or Low Or Last = 15, and (mask And
	''' enuFieldBid) &lt;&gt; 0 tests for a single field.
	''' </summary>
	enuFieldOpen = 1 '' do not change list when adding new fields!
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
    ''' &amp;H7FFFFFFF is Integer.MaxValue, with all 31 low bits set. It covers every flag above and
    ''' any added flag up to 2^30, because 2^31 is the sign bit and cannot be a positive Integer.
    ''' </summary>
    enuFieldAll = &H7FFFFFFF
End Enum

<System.Runtime.InteropServices.Guid("5D1344E4-0C25-40DC-B8D1-34F7FB71810B")>
Public Enum enuFieldType
	enuFieldTypeString = 0
	enuFieldTypeDate = 1
	enuFieldTypeBoolean = 2
	enuFieldTypeLong = 3
	enuFieldTypeSingle = 4
	enuFieldTypeDouble = 5
	enuFieldTypeBinary = 6
End Enum

<System.Runtime.InteropServices.Guid("936F7011-B15A-4413-BDED-467348141F5E")>
Public Enum enuFLColumnClass
    ''' <summary>
    ''' The members after None take implicit values 1 through 5 in listed order (Visual = 1 ...
    ''' MTSignal = 5), so a new class must go at the end to keep the existing numbers.
    ''' </summary>
    enucolumnClassNone = 0
	enuColumnClassVisual ' derived, these are built from the standard fields like close, open, first date, last date, volume, etc
	enuColumnClassProfile ' derived
	enuColumnClassDatabase ' backend data
	enuColumnClassIntraday ' live server data
    enuColumnClassMTSignal
End Enum

<System.Runtime.InteropServices.Guid("EEBE1A6C-E152-477B-80EE-9E4CD6E87756")>
Public Enum enuFLGrid
    ''' <summary>
    ''' The grid kinds are powers of two, so a set of grids combines into one mask: GRID_FOCUS Or
    ''' GRID_WATCH = 17.
    ''' </summary>
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32
End Enum


<System.Runtime.InteropServices.Guid("1D9F27B0-FD7E-4371-9381-C68AC4FD7B1F")>
Public Enum enuLockType
	''' <summary>
	''' No values are given, so the six lock types number 0 through 5 in listed order, and
	''' enuLockSymbolCurrent is the default 0.
	''' </summary>
	enuLockSymbolCurrent
	enuLockSymbolSector
	enuLockSymbolGroup
	enuLockSymbolSubGroup
	enuLockSymbolIndex
	enuLockSymbolSymbol
End Enum

<System.Runtime.InteropServices.Guid("09CC2124-7BA6-4960-8004-4D4A94B7F13E")>
Public Enum enuMode
    ''' <summary>
    ''' The values run 0 to 11 with no gaps, and STARTUP_MODE, at 0, is also what an unassigned mode
    ''' holds.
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

<System.Runtime.InteropServices.Guid("1AE71627-2FF6-4FD1-A1F8-CC28316022B7")>
Public Enum enuGraphType
	''' <summary>
	''' Values come from position, counting from 0: enuGraphTypeSignalsArray is 9, enuGraphTypeChart
	''' is 15 and enuGraphTypeSineWave is 35. Inserting a type mid-list renumbers every type after
	''' it, so new types belong at the end.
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
    enuGraphTypeSignalsArray 'line, text, etc
    enuGraphTypeSignal       ' enter, exit, pointer, target, etc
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
End Enum

<System.Runtime.InteropServices.Guid("DC710D99-BE0C-4B9C-BA91-62E6FBAA4273")>
Public Enum enuGraphProp
    ''' <summary>
    ''' Only the first member is pinned, at -9999, and the rest count up from it, so the eight
    ''' properties span -9999 to -9992. The member enuGraphType here is -9996; it is distinct from
    ''' the enum of that name and is reached as enuGraphProp.enuGraphType.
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

'OT designed Fulcrum properties in the space of its min and max properties for line drawing objects (like lines and pitchforks). That is, they used line props 200 to 300. These cannot be used as regular properties because some of the options in the properties (color and width, for example) were purposely disabled.


<System.Runtime.InteropServices.Guid("BD852A42-78E8-4F6B-9F72-1C0B9B4DF415")>
Public Enum enuFulcrumProp
    ''' <summary>
    ''' Values count up from 200: Date1 is 209, Price1 is 212 and Tag is 215. Every later member is
    ''' implicit, so inserting one shifts all the numbers after it, including the 216 noted below.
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
    enuLinePropTradingCushion '216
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
    ' Web client and web services properties
    enuLinePropEditingTradingParams
    ''' <summary>
    ''' This last member is 228, which leaves 229 to 300 unused in the range described above.
    ''' </summary>
    enuLinePropEndTBO
End Enum

<System.Runtime.InteropServices.Guid("D8DF55BC-2172-4C58-8832-550EF1146EA7")>
Public Enum enuDataChangedType
    ''' <summary>
    ''' The values are explicit, 1 to 5, and 0 is not a member, so an unset value matches none of
    ''' these change types.
    ''' </summary>
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged = 2
    enuRTData_ReduceBarsPC = 3
    enuRTData_StatusChanged = 4
    enuRTData_StatusChangedPC = 5
End Enum


<System.Runtime.InteropServices.Guid("6136DEE1-4B8A-448A-9EEE-F2325958659A")>
Public Enum enuHigherTimeframesMethod
    ''' <summary>
    ''' enuInvalid is 0, the default of any enum variable, so an unassigned method reads as invalid
    ''' rather than as one of the three real choices.
    ''' </summary>
    enuInvalid = 0
    enuAlign = 1
    enuUsePreviousBar = 2
    enuUseCurrentBar = 3
End Enum



''' <summary>
''' This enum defines how to deal with bad ticks in realtime data downloaded from live
''' data provider. Some data contain invalid ticks during corporate events like closing
''' of a position (e.g. closing of short position - Buy To Cover order).
''' </summary>
<System.Runtime.InteropServices.Guid("57C0B2FA-6328-4F5C-B83A-E97006834E1E")>
Public Enum enuBadTicksFilter
    ''' <summary>
    ''' This enum starts at 1 with enuNone. enuCommandId.enuNone and enuAnalyzedStrategies.enuNone
    ''' are both 0, so comparing members of different enums by name alone gives wrong matches.
    ''' </summary>
    enuNone = 1     '''Do not search and filter out invalid ticks.
    enuDefault = 2  '''Use the default search and filter methods.
    enuVT7 = 3      '''Use special VT7 algorithm to detect bad ticks.
    enuOT2008 = 4   '''Use algorithm inmplemented in NT2008 version.
End Enum

<System.Runtime.InteropServices.Guid("299FF42E-ED4F-4010-A297-B064F42176D5")>
Public Enum enuCommandId
    ''' <summary>
    ''' Command ids run 0 to 46 with no gaps, so each id names one command, and the next free id is
    ''' 47.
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
    enuUpdateAllSessions = 24
    enuSymbolUpdateAllSessions = 25
    enuFL_ConfigureFL = 26
    enuUpdatePortfolio = 27
    enuTrainNeuralNetwork = 28
    enuFLResort = 29
    ' added for quant perfomance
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
End Enum

<System.Runtime.InteropServices.Guid("C85201EC-D858-4DB5-8093-2F019268B487")>
Public Enum enuImportType
    ''' <summary>
    ''' enuImportInvalid is pinned at -1, so Excel, MDB and Text follow as 0, 1 and 2, and
    ''' NUMBER_IMPORT_TYPES lands on 3, the count of real types. A loop 0 To NUMBER_IMPORT_TYPES - 1
    ''' visits each type, and a type inserted before the counter keeps the count right.
    ''' </summary>
    enuImportInvalid = -1
    enuImportTypeExcel
    enuImportTypeMDB
    enuImportTypeText
    NUMBER_IMPORT_TYPES
End Enum

<System.Runtime.InteropServices.Guid("58DC27F3-3B34-4180-B425-8ABC5DA16DD6")>
Public Enum enuListRunOptions
	enuCurrentList = 1
	enuAllListsInProfile = 2
End Enum

<System.Runtime.InteropServices.Guid("7BFF256D-4C54-46CA-8E2B-D9FA40894CB3")>
Public Enum enuGroupVotingMethod
	''' <summary>
	''' Here enuAll is 2, while enuAnalyzedStrategies.enuAll is 1, so one cannot stand in for the
	''' other.
	''' </summary>
	enuMajority = 1
	enuAll = 2
	enuPercentage = 3
End Enum

<System.Runtime.InteropServices.Guid("F2CBC829-B4AF-45c1-A687-A7D934C800F2")>
Public Enum enuModelingDataUpdate
	''' <summary>
	''' enuInvalid (0) is the default, so an unset update mode stays distinct from the three real
	''' modes.
	''' </summary>
	enuInvalid = 0
    enuOnFirstUse = 1
    enuOpenProfile = 2
    enuManual = 3 'this is the only acceptable flavor for Modelling Snapshot mode. It will allow behaviour without updating any source Modeling DataBase dynamically on user layouts changing
End Enum

<System.Runtime.InteropServices.Guid("BFE9996D-A654-409E-8850-0DABA28E3B7B")>
Public Enum enuDrawCommand
    ''' <summary>
    ''' Values come from position, counting from 0: enuDrawLine is 3, enuDrawArc is 26 and
    ''' enuDrawSineWave is 35. The order differs from enuGraphType, where line is 2 and arc is 28,
    ''' so a value of one enum cannot be cast to the other.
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
End Enum

<System.Runtime.InteropServices.Guid("4163E6EE-DC33-446B-9B1E-79E745D2BB77")>
Public Enum enuCalculationMethod
    ''' <summary>
    ''' Net is 0, so it is the method an unassigned field uses.
    ''' </summary>
    enuCalculationMethodNet
    enuCalculationMethodPercent
End Enum

<System.Runtime.InteropServices.Guid("5701F768-27B1-4133-9204-B354F0301EEE")>
Public Enum enuCalculationType
    ''' <summary>
    ''' The values are explicit and no member takes 1, so the types cannot be stepped through by
    ''' adding 1.
    ''' </summary>
    enuCalculationTypeHitRate = 0
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit = 3
    enuCalculationTypeAvgPerTrade = 4
End Enum

<System.Runtime.InteropServices.Guid("AE11E73F-3C83-4B33-993C-DFD4EBEC839F")>
Public Enum enuCommissionReference
    ''' <summary>
    ''' enuTrade follows implicitly as 2.
    ''' </summary>
    enuShareContract = 1
    enuTrade
End Enum

<System.Runtime.InteropServices.Guid("3CAB2684-00BB-4BE8-8FF3-AC44C4D12A07")>
Public Enum enuAITrain
    ''' <summary>
    ''' The values are 0 to 2 by position, and enuAITrainNone is the default.
    ''' </summary>
    enuAITrainNone
    enuAITrainResumeTraining
    enuAITrainFull
End Enum

<System.Runtime.InteropServices.Guid("DA4CCED8-1A43-40E9-9772-40AB55E7C805")>
Public Enum enuBoxStyle
    ''' <summary>
    ''' enuBoxStyleBoth is 3, the same as enuBoxStyleSimple Or enuBoxStyleX (1 Or 2), so (style And
    ''' enuBoxStyleX) &lt;&gt; 0 is true for both X and Both.
    ''' </summary>
    enuBoxStyleNone = 0
    enuBoxStyleSimple = 1
    enuBoxStyleX = 2
    enuBoxStyleBoth = 3
End Enum

<System.Runtime.InteropServices.Guid("9244176A-CB69-48D5-80A5-70ECFC8A3D8F")>
Public Enum enuMoneyZoneUnit
    ''' <summary>
    ''' enuMoneyZoneUnitNone is 0, so an unset unit reads as none.
    ''' </summary>
    enuMoneyZoneUnitNone = 0
    enuMoneyZoneUnitTicksPerIncrement = 1
    enuMoneyZoneUnitPointsPerIncrement = 2
    enuMoneyZoneUnitIncrements = 3
End Enum
<System.Runtime.InteropServices.Guid("2ABF3EF4-F69F-41C5-9868-3EA482058378")>
Public Enum enuMoneyZoneHistorical
	enuHistorical = 0
	enuCurrent = 1
	enuAll = 2
End Enum
''' <summary>
''' This enum has no Guid attribute, unlike most enums here, so it carries no fixed COM identity.
''' </summary>
Public Enum enuMoneyZoneBoundaries
    enuDefault = 0
    enuWeekly = 1
    enuMonthly = 2
    enuQuartly = 3
End Enum

<System.Runtime.InteropServices.Guid("C50132BD-7F1F-4AAC-AD82-8F233108F3E5")>
Public Enum enuDeleteData
	enuDeleteNRecords = 0
	enuDeletePastDate = 1
	enuDeleteAll = 2
End Enum


<System.Runtime.InteropServices.Guid("18BC1FC4-2A7F-434B-A594-C49F59AA3B31")>
Public Enum enuDPConfirmation
    enuDPConfirmationTimeFrame = 0
    enuDPConfirmationIndex = 1
    enuDPConfirmationSector = 2
    enuDPConfirmationGroup = 3
    enuDPConfirmationSubGroup = 4
End Enum

<System.Runtime.InteropServices.Guid("CED96DE3-C312-4A20-B179-CE6BCC354491")>
Public Enum enuBasketType
    ''' <summary>
    ''' enuBasketTypeIndividual follows implicitly as 2.
    ''' </summary>
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual
End Enum

<System.Runtime.InteropServices.Guid("0F4C7BD3-6ABC-4375-8A99-8829E852E262")>
Public Enum enuAllocationMode
    enuDefineSingleSymbolAllocation = 0
    enuDefineBuyingPower = 1
End Enum

<System.Runtime.InteropServices.Guid("675C46D3-86C9-4f0b-81D8-7A8E4227597B")>
Public Enum enuEventPriority
    ''' <summary>
    ''' Only two distinct values exist: Min, Highest and Priority0 are all 0, and None, Lowest and
    ''' Max are all 1. By these names a lower number is a higher priority, and Select Case or
    ''' ToString cannot tell aliases of one value apart.
    ''' </summary>
    enuPriorityMin = 0
    enuPriorityHighest = 0
    enuPriority0 = 0
    enuPriorityNone = 1
    enuPriorityLowest = 1
    enuPriorityMax = 1
End Enum

<System.Runtime.InteropServices.Guid("EA068CED-9FC8-462C-B240-D172FF43B65B")>
Public Enum enuAnalyzedStrategies
    enuNone = 0
    enuAll = 1
    enuSpecified = 2
End Enum


<System.Runtime.InteropServices.Guid("8838D650-ED3E-4582-8A35-8A9E9FB7B344")>
Public Enum enuGlobalCurrencyIndicator
    enuInvalid = 0
    enuGlobalCurrencyBase = 1
    enuGlobalCurrencyCounter = 2
    enuGlobalCurrencyNotPresent = 3
End Enum


<System.Runtime.InteropServices.Guid("79D7BD43-0D87-4211-90DD-DB0E1747AF4C")>
Public Enum enuChartField
    ''' <summary>
    ''' enuChartFieldNone is -1, so 0 is a real field (Open) rather than an empty one. The values
    ''' are consecutive indices, unlike the bit flags of enuField: Bid is 32 there but 14 here.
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
    enuChartFieldBid = 14 ' important, this IDs are hardcoded in oChartView.fixedFields() mapping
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
    ''' This member aliases enuChartFieldBarEnds (33), so a loop 0 To enuChartFieldLastField covers
    ''' all 34 fields. A field added after BarEnds needs this alias moved to it.
    ''' </summary>
    enuChartFieldLastField = 33
End Enum


''' <summary>
''' This enum also has no Guid attribute; FilledWithClose is 0 and is therefore the default.
''' </summary>
Public Enum enuFilledPriceType
    FilledWithClose = 0
    FilledWithOpen = 1
    FilledWithStop = 2
    FilledWithLimit = 3
End Enum


'// --------------------------------------------------------------------------------------------------- //

<System.Runtime.InteropServices.Guid("7EEB5AD9-220F-4104-93CD-D050EFC6AAF8")>
Public Enum enuAccountValues

    ''' <summary>
    ''' The values run 1 to 19 with no gaps, and 0 is not a member.
    ''' </summary>
    enuAccountValuesCashBalance = 1                    ' Cash balance
    enuAccountValuesAccountValue = 2                   ' Equity
    enuAccountValuesStockValue = 3                     ' Stock value
    enuAccountValuesAvailableCash = 4                  ' Account funds available for trading
    enuAccountValuesAvailableCashwoOpenOrders = 5      ' Account funds available for trading
    enuAccountValuesAvailableCashForWithDrawal = 6     ' Cash balance the trader may withdraw (upon settlement)
    enuAccountValuesAvailableCashForWithDrawalwoOpenOrders = 7     ' Cash balance the trader may withdraw (upon settlement)
    enuAccountValuesStockBuyingPower = 8
    enuAccountValuesStockBuyingPowerwoOpenOrders = 9
    enuAccountValuesStockDayTradingBuyingPower = 10
    enuAccountValuesOptionBuyingPower = 11                 ' Funds available to purchase options
    enuAccountValuesOptionValue = 12                       ' Market value of Option positions
    enuAccountValuesMarginableEquity = 13                  ' Balance of account that is marginable
    enuAccountValuesEquityWithLoan = 14                    ' Account value plus the value of the equity in your margin account
    enuAccountValuesInitMarginReq = 15                     ' Dollar amount required to establish a new position. Your new margin requirement is displayed immediately
    enuAccountValuesUnalteredInitMarginReq = 16            ' Initial margin level the account needs to support existing positions
    enuAccountValuesMaintMarginReq = 17                    ' Margin level required to hold current position
    enuAccountValuesUnalteredMaintMarginReq = 18           ' Minimum margin required to hold current positions
    enuAccountValuesNetLiquidation = 19                    ' Total liquidation value minus any loans against the account

End Enum

'---------------------------------------------------------------------------------------------------------------
<System.Runtime.InteropServices.Guid("113A13DD-192A-4104-A425-AA6B75336328")>
Public Enum enuDPCalculationType
    ''' <summary>
    ''' Only the first value is set, so the rest follow as 2 through 12: TrendLines is 2,
    ''' PivotPoints is 3, EquityCurve is 9 and DynamicTarget is 12.
    ''' </summary>
    enuDPCalculationTypeVolatility = 1
    enuDPCalculationTypeTrendLines
    enuDPCalculationTypePivotPoints
    enuDPCalculationTypeMedian
    enuDPCalculationTypeSimpleMovAvg
    enuDPCalculationTypeCOTNetLongData
    enuDPCalculationTypePointAndFigure
    enuDPCalculationSWLevels
    enuDPCalculationEquityCurve 'for drawings mainly
    enuDPCalculationOptionPLCurve 'for drawings mainly
    enuDPCalculationWildersPivots 'special version of DC line usign Reversal1% parameters
    enuDPCalculationDynamicTarget 'enuDPCalculationDynamicTarget , constant line projection with target rr1 or rr2 type for selectable neighbor PP
End Enum

<System.Runtime.InteropServices.Guid("AD5BDD65-0767-497F-A88D-D60493F1CB30")>
Public Enum enuBrokerService
    ''' <summary>
    ''' The values are 0 to 2 by position, with enuBrokerServiceAll last.
    ''' </summary>
    enuBrokerServiceOrder
    enuBrokerServicePrices
    enuBrokerServiceAll
End Enum

<System.Runtime.InteropServices.Guid("08907DD7-CBEE-4379-BA28-C773C346613C")>
Public Enum enuBrokerHistory
    ''' <summary>
    ''' Values start at 1 and count up to enuBrokerHistoryOther at 7.
    ''' </summary>
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold
    enuBrokerHistoryCashDividend
    enuBrokerHistoryCredit
    enuBrokerHistoryMargin
    enuBrokerHistoryOrderFlowRebate
    enuBrokerHistoryOther
End Enum





