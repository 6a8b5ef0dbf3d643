' Shared enumerations for commands, errors, chart fields, drawing tools, time zones and related
' settings, all referred to by number elsewhere in the program. The Guid attribute on most of them
' comes from the imported System.Runtime.InteropServices namespace and gives each enum a fixed
' identity when it is exposed to COM. Where a member has no initializer, Visual Basic gives it one
' more than the member before it, and gives 0 to a first member. Inserting or reordering such
' members therefore renumbers every later one, which changes any value already stored or passed
' across COM.
Imports System.Runtime.InteropServices

'Enum definition for command id
<Guid("15FFA565-B8ED-444D-A20B-D246B486D2C3")> _
Public Enum enuCommandId
''' <summary>
''' enuNone is 0 and each command follows in order, so enuExit is 1 and enuModeChange is 2. A new
''' command added at the end leaves existing numbers unchanged.
''' </summary>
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
enuCalcATMColumns
enuCysaTroAddList
enuCysaTroRemoveList
enuCysaTroAddSymbol
enuCysaTroRemoveSymbol
enuFLFreeObjectsForSymbol
End Enum


<Guid("3B312CAB-D6FB-40B1-9FE7-0597101E6C5A")> _
Public Enum enuImportType
    ''' <summary>
    ''' -1 is a sentinel outside the valid range, so a failed lookup is never mistaken for a real
    ''' import type.
    ''' </summary>
    enuImportInvalid = -1
    enuImportTypeExcel = 0
    enuImportTypeMDB = 1
    enuImportTypeText = 2
    ''' <summary>
    ''' NUMBER_IMPORT_TYPES equals the count of valid types, so a loop from 0 to NUMBER_IMPORT_TYPES
    ''' - 1 visits Excel, MDB and Text. A new type needs this count raised to match.
    ''' </summary>
    NUMBER_IMPORT_TYPES = 3
End Enum


''' <summary>
''' Unlike most enums here, this one has no Guid attribute. Its values run 0 to 3.
''' </summary>
Public Enum enuFilledPriceType
    FilledWithClose
    FilledWithOpen
    FilledWithStop
    FilledWithLimit
End Enum


'<grey noautodoc>
'Enum definition for grid modes
<Guid("AD5D6658-7500-499F-80FE-5797636D8D77")> _
Public Enum enuFLGrid
    ''' <summary>
    ''' Each mode is a distinct power of two, so modes can be combined with Or and tested with And.
    ''' For example, GRID_FOCUS Or GRID_WATCH gives 17, and 17 And GRID_WATCH is nonzero. No member
    ''' is 0, so an empty combination has no name.
    ''' </summary>
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32
End Enum

<Guid("8DAE5CD1-1874-4FDD-91B2-D1F26F5A2366")> _
Public Enum enuFLColumnClass
    enucolumnClassNone = 0
    enuColumnClassVisual
    enuColumnClassProfile
    enuColumnClassDatabase
    enuColumnClassIntraday
    enuColumnClassMTSignal
    enuColumnClassOmniVest
End Enum

<Guid("041A1B6B-1B46-441A-BC2E-4D984B25A778")> _
Public Enum enuFieldType
    enuFieldTypeString = 0
    enuFieldTypeDate
    enuFieldTypeBoolean
    enuFieldTypeLong
    enuFieldTypeSingle
    enuFieldTypeDouble
    enuFieldTypeBinary
    enuFieldTypeAutoPrune
End Enum

<Guid("7FF83C31-471C-4E74-A439-4F572958B23A")> _
Public Enum enuErrorCode
    ''' <summary>
    ''' Success is 0 and every failure is negative, so a caller can treat any result below zero as
    ''' an error.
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
    ''' <summary>
    ''' The codes jump from -60 to -70, so no code lies between them and a code cannot be computed
    ''' by counting from another one.
    ''' </summary>
    enuErrorStreamingServerServerFull = -60
    enuErrorHistoryServerServerFull = -70
    enuErrorStreamingServerStackFull = -71
    enuErrorHistoryServerStackFull = -72
    enuErrorStreamingServerUnknown = -73
    enuErrorHistoryServerUnknown = -74
    enuErrorSetServerInsterestTimeout = -75
End Enum


'<grey noautodoc>


'</grey>

<Guid("2FB2184D-4A5F-41AA-88D5-92C818DBCDBC")> _
Public Enum enuHigherTimeframesMethod
    enuInvalid
    enuAlign
    enuUsePreviousBar
    enuUseCurrentBar
End Enum

<Guid("97490431-E932-4C34-8C0D-5CA41D4A86E3")> _
Public Enum enuModelingDataUpdate
    enuInvalid = 0
    enuOnFirstUse
    enuOpenProfile
    enuManual
End Enum

<Guid("87DA783B-D98B-4815-BA02-89A456A39A41")> _
Public Enum enuDeleteData
    enuDeleteNRecords = 0
    enuDeletePastDate
    enuDeleteAll
End Enum

<Guid("AF13EE11-8F65-4BC6-B648-3FE0BDA9BAB3")> _
Public Enum enuOptionType
    enuUnknown = 0
    enuWeekly
    enuRegular
    enuQuarterly
    enuIntraWeek
End Enum

<Guid("10FE9265-1613-4FC1-85AE-86D3A5DA6228")> _
Public Enum enuLineStyle
    ''' <summary>
    ''' The First and Last aliases bound the range. Solid shares 0 with First, and Last shares 4
    ''' with DashDotDot, so a loop from enuLineStyleFirst to enuLineStyleLast covers all five
    ''' styles. A style appended after DashDotDot needs Last moved to it.
    ''' </summary>
    enuLineStyleFirst = 0
    enuLineStyleSolid = enuLineStyleFirst
    enuLineStyleDash
    enuLineStyleDot
    enuLineStyleDashDot
    enuLineStyleDashDotDot
    enuLineStyleLast = enuLineStyleDashDotDot
End Enum

<Guid("E1CDB581-CEFD-400F-A02D-97FFBC523850")> _
Public Enum enuFillStyle
    ''' <summary>
    ''' Numbering starts at 1, so Opaque is 2. A variable left at its default of 0 holds no named
    ''' fill style.
    ''' </summary>
    enuFillStyleTransparent = 1
    enuFillStyleOpaque
End Enum

<Guid("2F088E29-9742-4A86-8643-1739E1F36C09")> _
Public Enum enuField
    ''' <summary>
    ''' Each field occupies one bit, so a set of requested fields is one Or-combined value. For
    ''' example, enuFieldBid Or enuFieldAsk is 96, and And with enuFieldAsk isolates the ask bit.
    ''' </summary>
    enuFieldOpen = 1
    enuFieldHigh = 2
    enuFieldLow = 4
    enuFieldLast = 8
    enuFieldPrevClose = 16
    enuFieldBid = 32
    enuFieldAsk = 64
    enuFieldVolume = 128
    enuFieldOpenInt = &H100
    enuFieldTradeSize = &H200
    enuFieldBidSize = &H400
    enuFieldAskSize = &H800
    enuFieldBidExchange = &H1000
    enuFieldAskExchange = &H2000
    enuFieldTradeTime = &H4000     '&O40000 octal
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
    ''' 2147483647 is Integer.MaxValue, with bits 0 through 30 all set. Every field defined above,
    ''' from &amp;H1 to &amp;H1000000, therefore survives an And with enuFieldAll.
    ''' </summary>
    enuFieldAll = 2147483647 'Set to maximum long value (to avoid overflow)
End Enum

<Guid("9EBC5053-F247-4B04-BF84-1CD2BFDD4EDD")> _
Public Enum enuChartSpeed
    ''' <summary>
    ''' Numbering starts at 1 and runs to enuFocusListSignalOnly at 4.
    ''' </summary>
    enuAnalyzeEntireChart = 1
    enuVoteLineOnly
    enuCacheSignals
    enuFocusListSignalOnly
End Enum


<Guid("B1347E39-CDA5-498D-89F4-E3AD94CA106C")> _
Public Enum enuChartField
    ''' <summary>
    ''' None is -1, which puts Open at 0 and BarEnds at 33. The 34 real fields can index a
    ''' zero-based array, with -1 meaning no field. Their order differs from the bit order of
    ''' enuField (Bid is 14 here but bit 5 there), so converting between the two enums needs an
    ''' explicit mapping.
    ''' </summary>
    enuChartFieldNone = -1
    enuChartFieldOpen
    enuChartFieldHigh
    enuChartFieldLow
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
    ''' LastField is an alias of BarEnds (33), so a loop ending at enuChartFieldLastField covers
    ''' every field. A field appended later needs this alias moved to it.
    ''' </summary>
    enuChartFieldLastField = enuChartFieldBarEnds
End Enum



<Guid("D60671D2-2AA4-4106-A259-34AAF46F2064")> _
Public Enum enuDPConfirmation
    enuDPConfirmationTimeFrame = 0
    enuDPConfirmationIndex
    enuDPConfirmationSector
    enuDPConfirmationGroup
    enuDPConfirmationSubGroup
End Enum

<Guid("B3E88E28-7DBB-49FB-8CC7-B943826AAA93")> _
Public Enum enuChartType
    ''' <summary>
    ''' The values run from Bar at 0 to Auto at 3.
    ''' </summary>
    enuChartTypeBar
    enuChartTypeCandle
    enuChartTypeLine
    enuChartTypeAuto
End Enum


<Guid("C68D0724-1BAE-428C-8960-695A7DC2B13D")> _
Public Enum enuDirection
    ''' <summary>
    ''' Down is 0 and Up is 1, so a default-initialized direction reads as Down.
    ''' </summary>
    enuDirectionDown
    enuDirectionUp
End Enum

<Guid("A2CDD963-9A20-41A3-98A5-BE2BA5F81132")> _
Public Enum enuCommissionReference
    ''' <summary>
    ''' Numbering starts at 1, so enuTrade is 2 and 0 has no name.
    ''' </summary>
    enuShareContract = 1
    enuTrade
End Enum

<Guid("DF0C1E62-7B53-4808-A85D-26570DBA107B")> _
Public Enum enuGroupVotingMethod
    ''' <summary>
    ''' Majority is 1, All is 2 and Percentage is 3.
    ''' </summary>
    enuMajority = 1
    enuAll
    enuPercentage
End Enum


<Guid("82279E8B-0975-4596-9344-B89F712F9974")> _
Public Enum enuNeuralNetworkPass
    ''' <summary>
    ''' The passes are numbered 0 to 6 in listed order, from enuAnalyze to enuReplaceInputs. Moving
    ''' a pass renumbers every pass after it.
    ''' </summary>
    enuAnalyze = 0
    enuCollectDataInitialize
    enuCollectData
    enuCollectDataFinalize
    enuTrain
    enuTrainPerSymbol
    enuReplaceInputs
End Enum

<Guid("F10FD048-57C6-4CC0-B1D3-C55B4BE58192")> _
Public Enum enuIndicatorType
    ''' <summary>
    ''' enuIndicatorTypeUnknown is 0, so an unset variable reads as Unknown.
    ''' </summary>
    enuIndicatorTypeUnknown
    enuIndicatorTypePriceBased
    enuIndicatorTypePriceEnvelope
    enuIndicatorTypeZeroBased
    enuIndicatorTypeOscillator
    enuIndicatorTypeLevel
    enuIndicatorTypeAccumulation
    enuIndicatorTypeCustomFilter
    enuIndicatorTypeVolumeBased
End Enum


''' <summary>
''' This enum has no Guid attribute. Auto is 0.
''' </summary>
Public Enum enuMTVisionBinMethod
    enuAuto
    enuEqualSize
    enuCustom
End Enum

''' <summary>
''' Every value is written out, so moving these lines would not change their numbers.
''' </summary>
Public Enum enuMoneyZoneBoundaries
    enuDefault = 0
    enuWeekly = 1
    enuMonthly = 2
    enuQuartly = 3
End Enum

''' <summary>
''' GuidAttribute is the full name of the same attribute written as Guid elsewhere in this file.
''' </summary>
<GuidAttribute("3114D413-9AE9-4978-B482-49F487846E0A")> _
Public Enum enuMoneyZoneHistorical
    enuHistorical = 0
    enuCurrent = 1
    enuAll = 2
End Enum

<Guid("2FCDF702-7662-48F7-B7A1-2C03724AD942")> _
Public Enum enuMoneyZoneUnit
    enuMoneyZoneUnitNone = 0
    enuMoneyZoneUnitTicksPerIncrement = 1
    enuMoneyZoneUnitPointsPerIncrement = 2
    enuMoneyZoneUnitIncrements = 3
End Enum


<Guid("270462D9-ACF0-4844-A3BA-0D06DB7E7443")> _
Public Enum enuGlobalCurrencyIndicator
    ''' <summary>
    ''' enuInvalid is 0, so an uninitialized variable reads as invalid rather than as a currency
    ''' role.
    ''' </summary>
    enuInvalid = 0
    enuGlobalCurrencyBase
    enuGlobalCurrencyCounter
    enuGlobalCurrencyNotPresent
End Enum

<Guid("C9935F96-0685-4821-9D50-B6B6C20A2F25")> _
Public Enum enuLineFlags As Int16
    B = &H16
    BF = 38
End Enum


'<grey noautodoc>
<Guid("4CC0A00E-75FE-4EC1-A070-692D2FCE8161")> _
Public Enum enuDataChangedType
    ''' <summary>
    ''' Numbering starts at 1 and runs to enuRTData_StatusChangedPC at 5.
    ''' </summary>
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged
    enuRTData_ReduceBarsPC
    enuRTData_StatusChanged
    enuRTData_StatusChangedPC
End Enum
'</grey>

<Guid("E5524BDE-3692-4266-BDE3-66811DE81AF7")> _
Public Enum enuKeyMasks

    ''' <summary>
    ''' The masks are separate bits, so held keys combine. For example, Shift plus Ctrl is 3, and a
    ''' single key is tested with And.
    ''' </summary>
    enuShiftMask = &H1
    enuCtrlMask = &H2
    enuAltMask = &H4

End Enum

<Guid("ACA37E75-70AE-4DF5-AD44-62D88CF4625E")> _
Public Enum enuMouseButtons

    ''' <summary>
    ''' Buttons use separate bits like the key masks, so left plus right together is 3.
    ''' </summary>
    enuLeftButton = &H1
    enuRightButton = &H2
    enuMiddleButton = &H4

End Enum

<Guid("C7516C94-1E21-4948-AD7B-20FAC0B9C961")> _
Public Enum enuMousePointers
    ''' <summary>
    ''' Values are explicit and not in numeric order, so each member keeps its number wherever it
    ''' sits in the list. enuDefault is 0.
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

<Guid("B33FA318-5224-42C9-831E-EE9D70738B1D")> _
Public Enum enuNSTimeZone
    ''' <summary>
    ''' Invalid is -1 and First aliases System at 0, with Dateline at 1. Last aliases Tonga at 74,
    ''' giving 75 zones. A loop from enuTZFirst to enuTZLast visits each one.
    ''' </summary>
    enuTZInvalid = -1
    enuTZFirst = 0
    enuTZSystem = enuTZFirst
    enuTZDateline
    enuTZSamoa
    enuTZHawaiian
    enuTZAlaskan
    enuTZPacific
    enuTZMountain
    enuTZUSArizona
    enuTZCanadaCentral
    enuTZCentral
    enuTZMexico
    enuTZCentralAmerica
    enuTZEastern
    enuTZSAPacific
    enuTZUSIndiana
    enuTZAtlantic
    enuTZSAWestern
    enuTZPacificSA
    enuTZNewfoundland
    enuTZESouthAmerica
    enuTZSAEastern
    enuTZGreenland
    enuTZMidAtlantic
    enuTZAzores
    enuTZCapeVerde
    enuTZGMT
    enuTZGreenwich
    enuTZCentralEurope
    enuTZRomance
    enuTZCentralEuropean
    enuTZWEurope
    enuTZWCentralAfrica
    enuTZSouthAfrica
    enuTZEEurope
    enuTZGTB
    enuTZIsrael
    enuTZEgypt
    enuTZFLE
    enuTZEAfrica
    enuTZRussian
    enuTZIran
    enuTZCaucasus
    enuTZArab
    enuTZArabian
    enuTZArabic
    enuTZAfghanistan
    enuTZWestAsia
    enuTZEkaterinburg
    enuTZIndia
    enuTZNepal
    enuTZSriLanka
    enuTZCentralAsia
    enuTZNCentralAsia
    enuTZMyanmar
    enuTZSEAsia
    enuTZNorthAsia
    enuTZNorthAsiaEast
    enuTZTaipei
    enuTZWAustralia
    enuTZChina
    enuTZSingapore
    enuTZTokyo
    enuTZYakutsk
    enuTZKorea
    enuTZCenAustralia
    enuTZAUSCentral
    enuTZAUSEastern
    enuTZWestPacific
    enuTZVladivostok
    enuTZTasmania
    enuTZEAustralia
    enuTZCentralPacific
    enuTZFiji
    enuTZNewZealand
    enuTZTonga
    enuTZLast = enuTZTonga
End Enum

<Guid("A0A8B9E6-457D-49E8-ADE3-FACC6E0BCD02")> _
Public Enum enuNTBCalcPrice
    ''' <summary>
    ''' enuInvalid is 0, and the calculation choices run 1 to 3.
    ''' </summary>
    enuInvalid = 0
    enuClose
    enuHighLow
    enuOpenHighLowClose
End Enum

<Guid("45382924-4C05-4DC6-B161-95EB4EFEE2F2")> _
Public Enum enuOptimizationGoal
    ''' <summary>
    ''' All three goals are written out explicitly, from 0 to 2.
    ''' </summary>
    enuEndingEquity = 0
    enuMaxAvgAnnualROI_AvgAnnualMDD = 1
    enuMaxTotalReturn_MDD = 2
End Enum

'<grey noautodoc>
<Guid("6C07171B-70FC-4191-B474-EED05096F84A")> _
Public Enum enuOptionsSimData
    ''' <summary>
    ''' Numbering starts at 1 and runs to enuMeanBidAsk at 4.
    ''' </summary>
    enuModeling = 1
    enuActualLast
    enuActualBidAsk
    enuMeanBidAsk
End Enum
'</grey>

<Guid("927C8D68-4B54-473E-AD68-B4508CD728AF")> _
Public Enum enuLeverageMode
    ''' <summary>
    ''' Invalid (-1) and NotSet (0) are separate values, so a default-initialized variable reads as
    ''' NotSet, not Invalid.
    ''' </summary>
    enuInvalid = -1
    enuNotSet = 0
    enuIncreaseNumberOfTrades
    enuIncreaseTradeSize
End Enum

<Guid("0F0838A3-456F-4290-A7EC-343E90DCDF17")> _
Public Enum enuChartColorScheme
    ''' <summary>
    ''' Custom is 1 and Dark is 7. Last aliases Dark, so adding a scheme after Dark needs Last moved
    ''' as well.
    ''' </summary>
    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal
    enuChartColorSchemeGrey
    enuChartColorSchemeReversed
    enuChartColorSchemeClasssicOT
    enuChartColorSchemeBlackWhite
    enuChartColorSchemeDark
    enuChartColorLast = enuChartColorSchemeDark
End Enum

<Guid("445B737E-8EBC-4A3B-977B-47FE10048B64")> _
Public Enum enuListRunOptions
    ''' <summary>
    ''' Numbering starts at 1, so enuAllListsInProfile is 2.
    ''' </summary>
    enuCurrentList = 1
    enuAllListsInProfile
End Enum

<Guid("8C330DE0-39F8-4D0D-83B6-889DA3C9E2AD")> _
Public Enum enuGraphType
    ''' <summary>
    ''' The types are numbered in order from enuGraphTypeOther at 0 to enuGraphTypeTradePlotManager
    ''' at 36. Appending keeps existing numbers, while inserting shifts every later one.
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

<Guid("75173EDB-E7E9-4F34-9055-1CB3C9A41739")> _
Public Enum enuDrawCommand
    ''' <summary>
    ''' Members run on in one sequence from Pointer at 0, including the ones without a Draw prefix
    ''' such as enuRegressionChannel.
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

'<grey noautodoc>
<Guid("C9335F6C-E974-40CF-860D-AED7B4FBD7A2")> _
Public Enum enuDPCalculationType
    ''' <summary>
    ''' Numbering starts at 1 and runs to enuDPCalculationDynamicTarget at 12.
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
    enuDPCalculationWildersPivots
    enuDPCalculationDynamicTarget
End Enum
'</grey>

<Guid("869CB805-AE09-4BCF-B2DE-BADFADBA1E17")> _
Public Enum enuEventPriority
    ''' <summary>
    ''' There are only two distinct values. Min, Highest and Priority0 all equal 0, and None, Lowest
    ''' and Max all equal 1, so a lower number is a higher priority. Converting 0 or 1 back to text
    ''' may give any one of its alias names.
    ''' </summary>
    enuPriorityMin = 0
    enuPriorityHighest = 0
    enuPriority0 = 0
    enuPriorityNone = 1
    enuPriorityLowest = 1
    enuPriorityMax = 1
End Enum

<Guid("52837809-B2EF-400D-A693-7A45DFF34052")> _
Public Enum enuMode
    ''' <summary>
    ''' STARTUP_MODE is 0, so a mode left at its default reads as startup.
    ''' </summary>
    STARTUP_MODE
    REAL_MODE
    LAB_MODE
    GAME_MODE
    AUTO_MODE
    WELCOME_MODE
    MARKET_MODE
    SIGNALS_MODE
    TRADES_MODE
    REMOTE_MODE
    SIMULATION_MODE
    HOT_STRATEGY_FINDER_MODE
End Enum



<Guid("20D984BC-400D-422C-8D3A-A5D0A5FECED0")> _
Public Enum enuLockType
    ''' <summary>
    ''' The lock targets run 0 to 5, from current to symbol.
    ''' </summary>
    enuLockSymbolCurrent
    enuLockSymbolSector
    enuLockSymbolGroup
    enuLockSymbolSubGroup
    enuLockSymbolIndex
    enuLockSymbolSymbol
End Enum

'<grey>
#Region "Fundamental Enum Fields"
<GuidAttribute("8F41F511-2C3D-488A-9F32-A4CB7AE2E906")> _
Public Enum enuFundamentalHistoricalField
    ''' <summary>
    ''' NotSet is 0 and First aliases BasicEPS at 1. Last aliases ZacksIndustryRank at 16, so a loop
    ''' from enuFirst to enuLast covers all 16 fields and skips NotSet.
    ''' </summary>
    enuNotSet = 0
    enuFirst = 1
    enuBasicEPS = enuFirst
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
    enuLast = enuZacksIndustryRank
End Enum
#End Region
'<grey>

'<grey noautodoc>
'Enum definition for Graph Properties
<Guid("1F81A861-3450-4D7A-81AC-93C12DA9BF72")> _
Public Enum enuGraphProp
    ''' <summary>
    ''' The values count up from -9999, so enuGraphPropShowAcrossAllTimeframes is -9992. The whole
    ''' range lies below zero and never coincides with enuFulcrumProp, which starts at 200.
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
'</grey>
'
'Enum definition for Fulcrum Props
<Guid("321CE1DB-8E2E-4003-86A3-8C95D67E4A81")> _
Public Enum enuFulcrumProp
    ''' <summary>
    ''' Blank lines do not affect numbering, so the members run continuously from 200 through
    ''' enuLinePropEndTBO at 228.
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

    ''' <summary>
    ''' Date1 is 209, Date2 is 210 and DateMid is 211, the values that follow the three
    ''' width-color-style triples at 200 to 208.
    ''' </summary>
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

    ''' <summary>
    ''' Activation and expiry properties continue the sequence from 224 to 228.
    ''' </summary>
    enuLinePropDateActivated
    enuLinePropDateExpired
    enuLinePropExpired
    enuLinePropEditingTradingParams
    enuLinePropEndTBO

End Enum

